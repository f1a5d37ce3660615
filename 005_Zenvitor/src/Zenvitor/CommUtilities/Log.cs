/*
 * Writes timestamped lines to one UTF-8 text file, taking m_lock around each file operation and
 * swallowing every I/O exception. Check rotates an oversized file to ".old" and writes a version
 * banner; newLine, i, w and both e overloads all end in Write, which appends one line.
 */
using System;
using System.IO;
using System.Text;

namespace Zenvitor.CommUtilities
{
    public enum enumLogType
    {
        LOG_DEBUG,
        LOG_INFO,
        LOG_WARNING,
        LOG_ERROR
    }

    /// <summary>
    /// Plain text log of one part: one line per entry with time and type. Writing never throws.
    /// </summary>
    public class Log
    {
        /// <summary>
        /// 2 * 1024 * 1024 = 2,097,152 bytes, tested only in Check, so the file can grow past it
        /// between calls.
        /// </summary>
        private const long MaxSize = 2 * 1024 * 1024;
        private readonly object m_lock = new object();

        public Log(string file, string version)
        {
            LogFile = file;
            Version = version;
        }

        public string LogFile { get; private set; }

        private string Version { get; set; }

        /// <summary>
        /// Prepares the log: creates its folder, moves a file over 2 MB aside to "*.old" and writes a
        /// start line with the part's version.
        /// </summary>
        public void Check()
        {
            lock (m_lock)
            {
                try
                {
                    Directory.CreateDirectory(Path.GetDirectoryName(Path.GetFullPath(LogFile)));
                    FileInfo info = new FileInfo(LogFile);
                    if (info.Exists && info.Length > MaxSize)
                    {
                        string old = LogFile + ".old";
                        // File.Move fails when the target exists, so the old copy is removed
                        // first; deleting a missing file does not throw.
                        File.Delete(old);
                        File.Move(LogFile, old);
                    }
                }
                catch (Exception)
                {
                }
            }
            Write(string.Format("===== {0} (version {1}) =====", DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss"), Version));
        }

        public void newLine()
        {
            Write("");
        }

        public void i(string msg)
        {
            log(enumLogType.LOG_INFO, msg);
        }

        public void w(string msg)
        {
            log(enumLogType.LOG_WARNING, msg);
        }

        public void e(string msg)
        {
            log(enumLogType.LOG_ERROR, msg);
        }

        public void e(Exception ex)
        {
            log(enumLogType.LOG_ERROR, ex == null ? "" : ex.ToString());
        }

        public void log(enumLogType type, string msg)
        {
            // Substring(4) drops the "LOG_" prefix, e.g. LOG_WARNING gives "[WARNING]"; every enum
            // name must keep that prefix.
            Write(string.Format("{0} [{1}] {2}", DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss.fff"), type.ToString().Substring(4), msg));
        }

        private void Write(string line)
        {
            lock (m_lock)
            {
                try
                {
                    // The folder is created again on each write, so entries are not lost if it was
                    // removed after Check.
                    Directory.CreateDirectory(Path.GetDirectoryName(Path.GetFullPath(LogFile)));
                    File.AppendAllText(LogFile, line + Environment.NewLine, Encoding.UTF8);
                }
                catch (Exception)
                {
                }
            }
        }
    }
}
