/*
 * Wraps a file path, caches its directory, name, title and extension, and lets callers delete the
 * file or read its creation time. Setting FullPath is the only way the cached parts change.
 * Subscribers to Deleting are told before the file is removed.
 */
using System;
using log4net;
using Zenvitor.AudioRecorder.Processors;
using System.IO;

namespace Zenvitor.AudioRecorder.Data
{
    public class FileRelatedObject
    {
        static ILog log = LogManager.GetLogger(typeof(FileRelatedObject));

        /// <summary>
        /// Starts with an empty handler, so it can be raised without a null check.
        /// </summary>
        public event EventHandler Deleting = delegate { };

        private string fullPath = "";
        public string FullPath
        {
            get
            {
                return fullPath;
            }
            // Each assignment first recomputes dir and fileName, then splits fileName into title
            // and extension, so all four cached parts follow the latest path.
            protected set
            {
                fullPath = value;
                FileDirectoryProcessor.GetFileDirAndName(fullPath, out dir, out fileName);
                FileDirectoryProcessor.GetFileTitleAndExt(fileName, out fileTile, out fileExt);
            }
        }

        private string fileName = "";
        public string FileName
        {
            get
            {
                return fileName;
            }
        }

        private string dir = "";
        public string Directory
        {
            get
            {
                return dir;
            }
        }

        private string fileTile = "";
        public string FileTitle
        {
            get
            {
                return fileTile;
            }
        }

        private string fileExt = "";
        public string FileExt
        {
            get
            {
                return fileExt;
            }
        }

        public FileRelatedObject()
        {

        }

        public FileRelatedObject(string file)
        {
            FullPath = file;
        }

        public void OnDeleting()
        {
            Deleting(this, EventArgs.Empty);
        }

        /// <summary>
        /// Deleting is raised before File.Delete, while the file still exists. Any exception, from
        /// a handler or from the delete, is only logged. A handler that throws therefore also skips
        /// the delete, and the caller gets no error.
        /// </summary>
        public void Delete()
        {
            try
            {
                Deleting(this, EventArgs.Empty);
                File.Delete(FullPath);
                if (log.IsInfoEnabled) log.InfoFormat("File deleted, {0}.", FullPath);
            }
            catch (Exception ex)
            {
                if (log.IsErrorEnabled) log.ErrorFormat("Error in deleting file, {0}, {1}.", FullPath, ex.Message);
            }
        }

        /// <summary>
        /// Falls back to DateTime.Now when the file is missing or FileInfo fails, so callers always
        /// get a time and never an exception.
        /// </summary>
        public DateTime GetCreateTime()
        {
            if (File.Exists(FullPath))
            {
                try
                {
                    var fi = new FileInfo(FullPath);
                    return fi.CreationTime;
                }
                catch (Exception ex)
                {
                    if (log.IsErrorEnabled) log.ErrorFormat("Failed to get file created time, {0}.", ex.Message);
                }
            }

            return DateTime.Now;
        }
    }
}
