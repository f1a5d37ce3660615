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
                    // Mono's shell execute does not reach xdg-open, so it is called directly.
                    if (System.Environment.OSVersion.Platform == System.PlatformID.Unix)
                    {
                        Process.Start("xdg-open", "\"" + url + "\"");
                    }
                    else
                    {
                        Process.Start(url);
                    }
                }
                catch
                {
                }
            }
        }
    }
}
