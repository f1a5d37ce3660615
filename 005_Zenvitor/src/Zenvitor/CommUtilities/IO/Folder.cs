using System.IO;

namespace Zenvitor.CommUtilities.IO
{
    /// <summary>
    /// Folder helper of the library. It stays internal: a public type here would make the namespace
    /// visible to the VB parts, where <c>IO.Path</c> under <c>Imports Zenvitor.CommUtilities</c> would
    /// then bind to this namespace instead of System.IO.
    /// </summary>
    internal static class Folder
    {
        /// <summary>
        /// Creates the folder when it is missing and returns its path.
        /// </summary>
        public static string Ensure(string path)
        {
            if (!Directory.Exists(path))
            {
                Directory.CreateDirectory(path);
            }
            return path;
        }
    }
}
