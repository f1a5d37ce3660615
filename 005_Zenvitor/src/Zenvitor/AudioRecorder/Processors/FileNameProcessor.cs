/*
 * Produces base names for new output files, without directory or extension. GenerateFileName picks
 * one of four rules: a running number, a timestamp, a user pattern with % tokens, or "Track_"
 * followed by the number. The number-based rules share one process-wide counter that starts at 1
 * and is never reset, so the names they produce stay distinct within a run. RemoveErrorChars
 * strips the characters listed in FileNameErrorChars. GetFileNameNotExist adds a " (n)" suffix
 * until no file with that name and extension exists in the target folder.
 */
using System;
using System.IO;
using System.Text;

namespace Zenvitor.AudioRecorder.Processors
{
    public class FileNameProcessor
    {
        private static log4net.ILog log = log4net.LogManager.GetLogger(typeof(FileNameProcessor));
        /// <summary>
        /// Shared counter behind the Number, Simple and %c names. Only GetIndexNum changes it,
        /// under indexNumMutex, so concurrent callers get distinct values.
        /// </summary>
        private static int indexNum = 0;
        private static object indexNumMutex = new object();
        private static string pattern;

        public static string Pattern
        {
            get { return pattern; }
            // Null or empty values are ignored, so the last non-empty pattern stays in effect.
            set { if (!string.IsNullOrEmpty(value)) pattern = value; }
        }

        public static string FileNameErrorChars
        {
            get { return ("/\\:,*?\"<>|"); }
        }

        public static string GenerateFileName(FileNameRule fileNameRule)
        {
            string retFileName;
            try
            {
                // Any exception from the chosen generator is logged and replaced by a fixed name,
                // so an exception never reaches the caller.
                switch (fileNameRule)
                {
                    case FileNameRule.Number:
                        retFileName = GetIndexNum().ToString();
                        break;
                    case FileNameRule.Datetime:
                        retFileName = GenerateDateTimeFileName();
                        break;
                    case FileNameRule.Pattern:
                        retFileName = GenerateFileNameByPattern();
                        break;
                    case FileNameRule.Simple:
                    default:
                        retFileName = GenerateSimpleFileName();
                        break;
                }
            }
            catch (Exception ex)
            {
                log.ErrorFormat("Failed to GenerateFileName, {0}, {1}.", fileNameRule.ToString(), ex.Message);
                retFileName = "screenshot";
            }
            return retFileName;
            
        }

        /// <summary>
        /// Remove windows file name error chars
        /// </summary>
        /// <param name="str"></param>
        /// <returns></returns>
        public static string RemoveErrorChars(string str)
        {
            if (string.IsNullOrEmpty(str))
            {
                return "";
            }

            StringBuilder stringBuilder = new StringBuilder(str.Length);
            char[] srcArray = str.ToCharArray();
            foreach (char curChar in srcArray)
            {
                // Each character is kept only if it does not appear in FileNameErrorChars, e.g.
                // "a:b?c" becomes "abc".
                if (FileNameErrorChars.IndexOf(curChar) == -1)
                {
                    stringBuilder.Append(curChar);
                }
            }

            return stringBuilder.ToString();
        }

        /// <summary>
        /// Get valid file name which file name can't already exist
        /// </summary>
        /// <param name="dir"></param>
        /// <param name="name"></param>
        /// <param name="ext"></param>
        /// <returns></returns>
        public static string GetFileNameNotExist(string dir, string name, string ext)
        {
            try
            {
                // The name is first checked as given. Only when that file exists does the method
                // try "name (1)", "name (2)" and so on.
                string fullPath = Path.Combine(dir, string.Format("{0}.{1}", name, ext));
                if (!File.Exists(fullPath))
                {
                    return name;
                }

                // Generate new name, name (1).ext
                int i = 1;
                string filename;
                // At most the suffixes 1 to 1000 are tried. The returned value has no extension,
                // e.g. "Track_3 (2)" when "Track_3.mp3" and "Track_3 (1).mp3" already exist.
                while (i < 1001)
                {
                    filename = string.Format("{0} ({1}).{2}", name, i, ext);
                    if (!File.Exists(Path.Combine(dir, filename)))
                    {
                        return string.Format("{0} ({1})", name, i);
                    }
                    i++;
                }

                if (i >= 1000)
                {
                    log.ErrorFormat("Not find suitable name for {0}, {1}, {2}, 1000 tried.", dir, name, ext);
                }
            }
            catch (Exception ex)
            {
                log.ErrorFormat("Failed to find suitable name for {0}, {1}, {2}; {3}.", dir, name, ext, ex.Message);
            }
            // An empty string signals that no free name was found or that checking the disk threw,
            // and callers must handle it.
            return "";
        }

        private static int GetIndexNum()
        {
            lock (indexNumMutex)
            {
                // The pre-increment inside the lock makes the first value 1 and ensures no two
                // callers see the same number.
                return ++indexNum;
            }
        }

        private static string GenerateSimpleFileName()
        {
            return string.Format("Track_{0}", GetIndexNum());
        }

        private static string GenerateDateTimeFileName()
        {
            DateTime date = DateTime.Now;
            // Uses local time: a four-digit year, then two-digit month and day, an underscore, and
            // two-digit hour (0 to 23), minute and second, all zero-padded.
            return string.Format("{0:d4}{1:d2}{2:d2}_{3:d2}{4:d2}{5:d2}", date.Year, date.Month, date.Day, date.Hour, date.Minute, date.Second);
        }

        private static string GenerateFileNameByPattern()
        {
            // An unset pattern falls back to the Track_ form, which still advances the counter.
            if (string.IsNullOrEmpty(pattern))
            {
                return GenerateSimpleFileName();
            }
            return FillPattern();
        }

        private static string FillPattern()
        {
            string filePattern = pattern;
            bool bHaveYear = false, bHaveMonth = false, bHaveDay = false,
                bHaveHour = false, bHaveMinute = false, bHaveSecond = false, bHaveIndexNum = false;
            // Scans for each '%' and the character after it. The loop stops one short of the end,
            // so a trailing '%' stays as plain text. Tokens are case-sensitive: M is the month and
            // m the minute.
            for (int i = 0; i < filePattern.Length - 1; i++)
            {
                if (filePattern[i] == '%')
                {
                    switch (filePattern[i + 1])
                    {
                        case 'Y':
                            bHaveYear = true;
                            break;
                        case 'M':
                            bHaveMonth = true;
                            break;
                        case 'D':
                            bHaveDay = true;
                            break;
                        case 'h':
                            bHaveHour = true;
                            break;
                        case 'm':
                            bHaveMinute = true;
                            break;
                        case 's':
                            bHaveSecond = true;
                            break;
                        case 'c':
                            bHaveIndexNum = true;
                            break;
                    }
                }
            }

            // DateTime.Now is read once, so all date tokens come from the same moment. The counter
            // is advanced only if %c is present, and then once, so several %c tokens share one
            // number. Example: "Rec_%Y-%M_%c" becomes "Rec_", the year, "-", the two-digit month,
            // "_" and the next counter value.
            DateTime date = DateTime.Now;
            if (bHaveYear)
            {
                filePattern = filePattern.Replace("%Y", date.Year.ToString());
            }
            if (bHaveMonth)
            {
                filePattern = filePattern.Replace("%M", string.Format("{0:d2}", date.Month));
            }
            if (bHaveDay)
            {
                filePattern = filePattern.Replace("%D", string.Format("{0:d2}", date.Day));
            }
            if (bHaveHour)
            {
                filePattern = filePattern.Replace("%h", string.Format("{0:d2}", date.Hour));
            }
            if (bHaveMinute)
            {
                filePattern = filePattern.Replace("%m", string.Format("{0:d2}", date.Minute));
            }
            if (bHaveSecond)
            {
                filePattern = filePattern.Replace("%s", string.Format("{0:d2}", date.Second));
            }
            if (bHaveIndexNum)
            {
                filePattern = filePattern.Replace("%c", GetIndexNum().ToString());
            }
            return filePattern;
        }

    }
}
