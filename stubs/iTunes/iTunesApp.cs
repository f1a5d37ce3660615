/*
 * Stand-in for the iTunes COM object (iTunesLib.iTunesApp, ProgId "iTunes.Application"), with only
 * the members Zenvitor.iTunes calls: Version and LibraryPlaylist.AddFile. Mono's
 * Interaction.CreateObject finds a class by its ProgId attribute in the assemblies beside the
 * program, so this plugs in unchanged. The library it keeps is a text file, one added file a line:
 * "iTunes Library.txt" in the folder iTunes under the user's application data.
 */
using System;
using System.IO;
using System.Runtime.InteropServices;

namespace iTunesLib
{
    [ComVisible(true)]
    [ProgId("iTunes.Application")]
    public class iTunesApp
    {
        public string Version
        {
            get { return typeof(iTunesApp).Assembly.GetName().Version.ToString(); }
        }

        public IITLibraryPlaylist LibraryPlaylist
        {
            get { return new IITLibraryPlaylist(); }
        }
    }

    public class IITLibraryPlaylist
    {
        private static readonly object libraryLock = new object();

        /// <summary>
        /// The library file, shared by every instance and kept between runs.
        /// </summary>
        public static string LibraryFile
        {
            get
            {
                return Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "iTunes", "iTunes Library.txt");
            }
        }

        /// <summary>
        /// Adds the file to the library, once; null (as iTunes gives no status) when the file does not exist.
        /// </summary>
        public IITOperationStatus AddFile(string filePath)
        {
            if (string.IsNullOrEmpty(filePath) || !File.Exists(filePath))
            {
                return null;
            }
            string full = Path.GetFullPath(filePath);
            lock (libraryLock)
            {
                Directory.CreateDirectory(Path.GetDirectoryName(LibraryFile));
                if (!File.Exists(LibraryFile) || Array.IndexOf(File.ReadAllLines(LibraryFile), full) < 0)
                {
                    File.AppendAllText(LibraryFile, full + Environment.NewLine);
                }
            }
            return new IITOperationStatus();
        }
    }

    /// <summary>
    /// What AddFile answers; the caller only checks that there is one.
    /// </summary>
    public class IITOperationStatus
    {
    }
}
