/*
 * Formats a byte count with binary units: bytes or whole kilobytes below one megabyte, and two
 * digits after the point for megabytes and gigabytes.
 */
namespace Zenvitor.AudioRecorder.Processors
{
    /// <summary>
    /// File size process tool
    /// </summary>
    public static class SizeProcessor
    {
        #region file size define

        private const long KB = 1024;
        private const long MB = 1024 * 1024;
        private const long GB = 1024 * 1024 * 1024;

        /// <summary>
        /// Turns bytes to formated string
        /// </summary>
        public static string SizeToFormatted(long bytes)
        {
            if (bytes < KB)
            {
                return string.Format("{0}B", bytes);
            }
            else if (bytes < MB)
            {
                return string.Format("{0}KB", bytes / KB);
            }
            else if (bytes < GB)
            {
                // Example: 1572864 bytes is 1 MB plus 512 KB; 512 KB is 50 hundredths of a MB, so the
                // result is "1.50MB".
                return string.Format("{0}.{1:d2}MB", bytes / MB, (bytes % MB) * 100 / MB);
            }

            return string.Format("{0}.{1:d2}GB", bytes / GB, (bytes % GB) * 100 / GB);
        }

        #endregion
    }
}
