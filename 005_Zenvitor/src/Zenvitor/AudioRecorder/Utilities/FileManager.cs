/*
 * Hands a URL or path to the shell via Process.Start. Null or empty input is ignored, and failures
 * are swallowed.
 */
using System.Windows;
using System.Diagnostics;

namespace Zenvitor.AudioRecorder.Utilities
{
    public static class FileManager
    {
        /// <summary>
        /// Open url by default explorer.
        /// </summary>
        public static void OpenUrl(string url)
        {
            if (!string.IsNullOrEmpty(url))
            {
                try
                {
                    Process.Start(url);
                }
                catch
                {
                }
            }
        }
    }
}
