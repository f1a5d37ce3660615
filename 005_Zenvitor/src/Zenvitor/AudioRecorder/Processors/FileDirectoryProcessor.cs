/*
 * Sets up the folders the recorder writes into and offers helpers to split paths and show folders
 * in Explorer. The static constructor builds a root folder under the user's Music folder plus
 * Recording, Download, Editor and Convert subfolders. If a subfolder cannot be created it falls
 * back to the root, and the root itself falls back to the program folder, so each Default…Dir
 * property holds a path ending in a backslash. OpenDirectoryForFile splits a path with
 * GetFileDirAndName and passes the result to OpenDirectory.
 */
using System;
using System.IO;

namespace Zenvitor.AudioRecorder.Processors
{
    public class FileDirectoryProcessor
    {
        static FileDirectoryProcessor()
        {
            IntializeDefaultOutputDirectory();
        }

        /// <summary>
        /// The class has only static members, and the private constructor prevents instances.
        /// </summary>
        private FileDirectoryProcessor() { }

        private static log4net.ILog log = log4net.LogManager.GetLogger(typeof(FileDirectoryProcessor));
        /// <summary>
        /// These hold empty strings only until the static constructor fills them, which happens
        /// before any property can be read.
        /// </summary>
        private static string defaultOutputDir = "", defaultRecordingOutputDir = "", defaultDownloadOutputDir = "", defaultEditorOutputDir = "", defaultConvertOutputDir = "", defaultTextToAudioOutputDir = "";

        public static string DefaultRecordingOutputDir
        {
            get { return defaultRecordingOutputDir; }
        }

        public static string DefaultDownloadOutputDir
        {
            get { return defaultDownloadOutputDir; }
        }

        public static string DefaultEditorOutputDir
        {
            get { return defaultEditorOutputDir; }
        }

        public static string DefaultConvertOutputDir
        {
            get { return defaultConvertOutputDir; }
        }

        public static string DefaultTextToAudioOutputDir
        {
            get { return defaultTextToAudioOutputDir; }
        }

        /// <summary>
        /// Nothing happens when the path has no directory part, e.g. a bare "song.mp3" or a path
        /// whose only separator is at index 0.
        /// </summary>
        public static void OpenDirectoryForFile(string targetFile)
        {
            string dirPath, fileName;
            GetFileDirAndName(targetFile, out dirPath, out fileName);

            if (!string.IsNullOrEmpty(dirPath))
            {
                OpenDirectory(dirPath, targetFile);
            }
        }

        public static void OpenDirectory(string dirPath, string targetFile = "")
        {
            try
            {
                // When the file exists, Explorer is started with /select so the folder opens with
                // that file highlighted. Otherwise the folder alone is opened if it exists, and
                // nothing happens when neither exists.
                if (!string.IsNullOrEmpty(targetFile) && File.Exists(targetFile))
                {
                    // Open explorer
                    System.Diagnostics.Process.Start("explorer.exe", string.Format(" /select,\"{0}\"", targetFile));
                }
                else if (Directory.Exists(dirPath))
                {
                    System.Diagnostics.Process.Start("explorer.exe", string.Format("\"{0}\"", dirPath));
                }
            }
            catch (Exception ex)
            {
                // A failure to start Explorer is logged and swallowed, so callers never see an
                // exception from this method.
                log.ErrorFormat("Failed to open dir, {0}, {1}, {2}.", dirPath, targetFile, ex.Message);
            }
        }

        /// <summary>
        /// directory path is valid
        /// </summary>
        /// <param name="path"></param>
        /// <returns></returns>
        public static bool IsValidDir(string path)
        {
            if (string.IsNullOrEmpty(path))
            {
                return false;
            }
            return Directory.Exists(path);
        }

        /// <summary>
        /// Get dir path and file name from file full path
        /// </summary>
        /// <param name="fullPath"></param>
        /// <param name="dir"></param>
        /// <param name="name"></param>
        public static void GetFileDirAndName(string fullPath, out string dir, out string name)
        {
            // Both outputs start empty so that every early return leaves them defined.
            dir = "";
            name = "";
            if (string.IsNullOrEmpty(fullPath))
            {
                return;
            }

            // try get index of last diagonal
            int lastDiagonalIndex = fullPath.LastIndexOf('\\');
            // The backslash is tried first, and the forward slash is used only when no backslash
            // appears at all. In "a/b\c" the backslash wins, giving dir "a/b\" and name "c".
            if (lastDiagonalIndex == -1)
            {
                lastDiagonalIndex = fullPath.LastIndexOf('/');
            }

            // A separator at index 0 is treated like no separator, so "\song.mp3" yields name
            // "\song.mp3" and an empty dir.
            if (lastDiagonalIndex == -1 || lastDiagonalIndex == 0)
            {
                name = fullPath;
                return;
            }

            // A trailing separator means the whole string is a directory, and name stays empty.
            if (lastDiagonalIndex == (fullPath.Length - 1))
            {
                dir = fullPath;
                return;
            }

            // The directory keeps its trailing separator: "C:\Music\a.mp3" gives dir "C:\Music\"
            // and name "a.mp3".
            dir = fullPath.Substring(0, lastDiagonalIndex + 1);
            name = fullPath.Substring(lastDiagonalIndex + 1);
        }

        /// <summary>
        /// Get title and ext from file name
        /// </summary>
        /// <param name="fileName"></param>
        /// <param name="title"></param>
        /// <param name="ext"></param>
        public static void GetFileTitleAndExt(string fileName, out string title, out string ext)
        {
            title = "";
            ext = "";
            if (string.IsNullOrEmpty(fileName))
            {
                return;
            }

            // try get index of last dot
            int lastDotIndex = fileName.LastIndexOf('.');
            // The split is on the last dot, so "a.b.mp3" gives title "a.b" and ext "mp3". A
            // trailing dot gives an empty ext, and a name with no dot becomes the whole title.
            if (lastDotIndex == -1)
            {
                title = fileName;
                return;
            }

            if (lastDotIndex == (fileName.Length - 1))
            {
                title = fileName.Substring(0, lastDotIndex);
                return;
            }

            title = fileName.Substring(0, lastDotIndex);
            ext = fileName.Substring(lastDotIndex + 1);
        }

        /// <summary>
        /// Get file title from full path
        /// </summary>
        /// <param name="fullPath"></param>
        /// <returns></returns>
        public static string GetFileTitle(string fullPath)
        {
            string dir, name;
            GetFileDirAndName(fullPath, out dir, out name);

            string title = "";
            if (!string.IsNullOrEmpty(name))
            {
                // try get index of last dot
                int lastDotIndex = name.LastIndexOf('.');
                // Everything from the last dot onward is dropped, so "C:\x\song.v2.mp3" gives
                // "song.v2". A name with no dot is returned whole, and a path ending in a
                // separator gives an empty title.
                if (lastDotIndex == -1)
                {
                    title = name;
                }
                else if (lastDotIndex == name.Length - 1)
                {
                    title = name.Substring(0, lastDotIndex);
                }
                else
                {
                    title = name.Substring(0, lastDotIndex);
                }
            }
            return title;
        }


        /// <summary>
        /// Create and initialize the output path
        /// </summary>
        private static void IntializeDefaultOutputDirectory()
        {
            // default output path is "MyMusic\Zenvitor\App.CommonName\..."
            defaultOutputDir = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.MyMusic), "Zenvitor", App.CommonName) + Path.DirectorySeparatorChar;
            // If the root cannot be created, the program's startup folder becomes the root, and
            // every subfolder below is then created next to the executable instead.
            if (!CreateDir(defaultOutputDir))
            {
                // Failed, using exe dir
                defaultOutputDir = System.Windows.Forms.Application.StartupPath + Path.DirectorySeparatorChar;
            }

            // reset the record file defaultOutputDir to MyMusic\Zenvitor\App.CommonName\Recording\...
            defaultRecordingOutputDir = Path.Combine(defaultOutputDir, "Recording") + Path.DirectorySeparatorChar;
            // Each subfolder is tried independently. A failure for one does not affect the others
            // and only redirects that one to the root.
            if (!CreateDir(defaultRecordingOutputDir))
            {
                // Failed, using defaultOutputDir
                defaultRecordingOutputDir = defaultOutputDir;
            }

            // reset the download file defaultOutputDir to MyMusic\Zenvitor\App.CommonName\Download\...
            defaultDownloadOutputDir = Path.Combine(defaultOutputDir, "Download") + Path.DirectorySeparatorChar;
            if (!CreateDir(defaultDownloadOutputDir))
            {
                // Failed, using defaultOutputDir
                defaultDownloadOutputDir = defaultOutputDir;
            }

            // reset the editor file defaultOutputDir to MyMusic\Zenvitor\App.CommonName\Editor\...
            defaultEditorOutputDir = Path.Combine(defaultOutputDir, "Editor") + Path.DirectorySeparatorChar;
            if (!CreateDir(defaultEditorOutputDir))
            {
                // Failed, using defaultOutputDir
                defaultEditorOutputDir = defaultOutputDir;
            }

            // reset the convert file defaultOutputDir to MyMusic\Zenvitor\App.CommonName\Convert\...
            defaultConvertOutputDir = Path.Combine(defaultOutputDir, "Convert") + Path.DirectorySeparatorChar;
            if (!CreateDir(defaultConvertOutputDir))
            {
                // Failed, using defaultOutputDir
                defaultConvertOutputDir = defaultOutputDir;
            }

            defaultTextToAudioOutputDir = Path.Combine(defaultOutputDir, "TextToAudio") + Path.DirectorySeparatorChar;
            if (!CreateDir(defaultTextToAudioOutputDir))
            {
                defaultTextToAudioOutputDir = defaultOutputDir;
            }
        }

        /// <summary>
        /// Create directory
        /// </summary>
        /// <param name="dirPath"></param>
        /// <returns></returns>
        private static bool CreateDir(string dirPath)
        {
            // An existing directory counts as success and is left untouched. Creation errors are
            // logged and reported as false rather than thrown.
            if (!Directory.Exists(dirPath))
            {
                try
                {
                    Directory.CreateDirectory(dirPath);
                    log.InfoFormat("Directory {0} created.", dirPath);
                }
                catch (Exception ex)
                {
                    log.ErrorFormat("Failed to create {0}, {1}.", dirPath, ex.Message);
                    return false;
                }
            }
            return true;
        }
    }
}
