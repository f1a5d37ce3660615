/*
 * Guards against a second running copy with a named mutex keyed by the entry assembly's full name.
 * CreateMutex returns true only if this process created the mutex, and false on any exception. The
 * static field keeps it alive until ReleaseMutex closes it.
 */
using System.Threading;

namespace Zenvitor.AudioRecorder.Utilities
{
    public static class SingleInstance
    {
        public static bool CreateMutex()
        {
            bool ret = false;

            try
            {
                mutex = new Mutex(true, System.Reflection.Assembly.GetEntryAssembly().FullName, out ret);
            }
            catch
            {
            }

            return ret;
        }

        public static void ReleaseMutex()
        {
            try
            {
                if (mutex != null)
                {
                    mutex.Close();
                }
            }
            catch
            {
            }
        }

        private static Mutex mutex;     // 用来确定只有单个实例运行
    }
}
