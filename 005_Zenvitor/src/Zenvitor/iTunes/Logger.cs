using Zenvitor.CommUtilities;

namespace Zenvitor.iTunes
{
    internal class Logger
    {
        private static Log m_log = null;

        /// <summary>
        /// Created on first read and reused; Check runs only at creation.
        /// </summary>
        internal static Log Log
        {
            get
            {
                if (m_log == null)
                {
                    m_log = new Log(Config.LogFile, Config.Version);
                    m_log.Check();
                }
                return m_log;
            }
        }
    }
}
