/*
 * Splits durations into hour, minute and second parts, or formats them as display strings, using
 * integer division, so fractions of a second are dropped. The string methods return an empty
 * string for negative input and differ only in how they show days and a zero hour.
 */
namespace Zenvitor.AudioRecorder.Processors
{
    /// <summary>
    /// Time processor
    /// </summary>
    public static class TimeProcessor
    {
        #region time converter        

        /// <summary>
        /// Millisecond to format 24 time hour min sec
        /// </summary>
        /// <param name="millisecond">time in milliseconds</param>
        /// <param name="hour">output hour</param>
        /// <param name="minute">output minute</param>
        /// <param name="second">output second</param>
        public static void MillisecondToHourMinSec(long millisecond, out long hour, out long minute, out long second)
        {
            // Hours do not wrap at 24. Example: 3725000 ms gives 1, 2 and 5, and 90000000 ms gives
            // 25, 0 and 0.
            long totoalSeconds = millisecond / 1000;
            hour = totoalSeconds / 3600;
            minute = (totoalSeconds % 3600) / 60;
            second = totoalSeconds - hour * 3600 - minute * 60;
        }

        /// <summary>
        /// Changes seconds in to 24 time format70:12
        /// </summary>
        /// <param name="totoalSeconds"></param>
        public static string SecondToFormattedTimeNoDay(long totoalSeconds)
        {
            if (totoalSeconds < 0)
            {
                return "";
            }

            long hour = totoalSeconds / 3600;
            long minute = (totoalSeconds % 3600) / 60;
            long second = totoalSeconds - hour * 3600 - minute * 60;

            // The hour is unpadded and shown only when it is non-zero. Example: 4212 gives
            // "1:10:12", 65 gives "01:05" and 90000 gives "25:00:00".
            if (hour > 0)
            {
                return string.Format("{0}:{1:d2}:{2:d2}", hour, minute, second);
            }
            else
            {
                return string.Format("{0:d2}:{1:d2}", minute, second);
            }
        }

        /// <summary>
        /// Changes seconds in to 24 time format
        /// </summary>
        /// <param name="totoalSeconds"></param>
        public static string SecondToFormattedTime(long totoalSeconds)
        {
            if (totoalSeconds < 0)
            {
                return "";
            }

            // Whole days are split off first. Example: 90061 gives 1 day plus 3661 s, so
            // "1.01:01:01", while 3661 alone gives "01:01:01".
            long days = totoalSeconds / (24 * 3600);
            totoalSeconds -= (24 * 3600) * days;

            long hour = totoalSeconds / 3600;
            long minute = (totoalSeconds % 3600) / 60;
            long second = totoalSeconds - hour * 3600 - minute * 60;


            if (days > 0)
            {
                return string.Format("{0}.{1:d2}:{2:d2}:{3:d2}", days, hour, minute, second);
            }

            return string.Format("{0:d2}:{1:d2}:{2:d2}", hour, minute, second);
        }

        /// <summary>
        /// Changes seconds in to 24 time format min:second if less than an hour
        /// </summary>
        /// <param name="totoalSeconds"></param>
        public static string SecondToShortFormattedTime(long totoalSeconds)
        {
            if (totoalSeconds < 0)
            {
                return "";
            }

            long days = totoalSeconds / (24 * 3600);
            totoalSeconds -= (24 * 3600) * days;

            long hour = totoalSeconds / 3600;
            long minute = (totoalSeconds % 3600) / 60;
            long second = totoalSeconds - hour * 3600 - minute * 60;


            if (days > 0)
            {
                return string.Format("{0}.{1:d2}:{2:d2}:{3:d2}", days, hour, minute, second);
            }

            // Below a day, a zero hour is dropped. Example: 59 gives "00:59", while 3661 gives
            // "01:01:01".
            if (hour > 0)
            {
                return string.Format("{0:d2}:{1:d2}:{2:d2}", hour, minute, second);
            }

            return string.Format("{0:d2}:{1:d2}", minute, second);
        }

        #endregion
    }
}
