using System;
using System.Windows.Forms;

namespace Zenvitor.ScreenCaptureImage
{
    public static class ClipboardHelper
    {
        private static log4net.ILog log = log4net.LogManager.GetLogger(typeof(ClipboardHelper));

        /// <summary>
        /// The text on the clipboard, or "" when it holds none or cannot be read.
        /// </summary>
        public static string GetString()
        {
            try
            {
                return Clipboard.ContainsText() ? Clipboard.GetText() : "";
            }
            catch (Exception ex)
            {
                log.ErrorFormat("Failed to read the clipboard, {0}.", ex.Message);
                return "";
            }
        }
    }
}
