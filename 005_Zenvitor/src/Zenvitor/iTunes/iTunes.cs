using System;
using Microsoft.VisualBasic;
using Zenvitor.iTunes;

// The class lives in the program's namespace: the program calls it as iTunes.X from namespaces under
// Zenvitor.AudioRecorder, where a bare "iTunes" would otherwise name the namespace Zenvitor.iTunes.
namespace Zenvitor.AudioRecorder
{
    /// <summary>
    /// Talks to iTunes through its COM object, created by ProgId and late bound. Every call asks
    /// COM again, so iTunes can be started or closed in between.
    /// </summary>
    public static class iTunes
    {
        public static bool IsAvailable()
        {
            return GetApp() != null;
        }

        /// <summary>
        /// Null when iTunes can't be reached.
        /// </summary>
        public static iTunesInfo GetInfo()
        {
            try
            {
                dynamic app = GetApp();
                return app == null ? null : new iTunesInfo { Version = (string)app.Version };
            }
            catch (Exception ex)
            {
                Logger.Log.e("Failed to get iTunes info, " + ex.Message);
                return null;
            }
        }

        /// <summary>
        /// Adds the file to the iTunes library; false when iTunes refused or can't be reached.
        /// </summary>
        public static bool AddFile(string file)
        {
            try
            {
                dynamic app = GetApp();
                if (app == null) return false;
                object status = app.LibraryPlaylist.AddFile(file);
                Logger.Log.i(string.Format("Added to iTunes: {0}, {1}.", file, status != null));
                return status != null;
            }
            catch (Exception ex)
            {
                Logger.Log.e(string.Format("Failed to add to iTunes: {0}, {1}.", file, ex.Message));
                return false;
            }
        }

        private static object GetApp()
        {
            try
            {
                return Interaction.CreateObject(Config.ProgId);
            }
            catch (Exception ex)
            {
                Logger.Log.w("iTunes is not available, " + ex.Message);
                return null;
            }
        }
    }
}
