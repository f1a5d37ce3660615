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
                // Under Mono a named mutex is seen by its own process only; a lock on a file of the
                // user guards across processes there.
                if (ret && System.Environment.OSVersion.Platform == System.PlatformID.Unix)
                {
                    ret = false;
                    lockFile = new System.IO.FileStream(System.IO.Path.Combine(System.Environment.GetFolderPath(System.Environment.SpecialFolder.ApplicationData, System.Environment.SpecialFolderOption.Create),
                        System.Reflection.Assembly.GetEntryAssembly().GetName().Name + ".lock"), System.IO.FileMode.OpenOrCreate, System.IO.FileAccess.ReadWrite, System.IO.FileShare.ReadWrite);
                    lockFile.Lock(0, 1);
                    ret = true;
                }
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
                if (lockFile != null)
                {
                    lockFile.Close();
                }
            }
            catch
            {
            }
        }

        private static Mutex mutex;     // 用来确定只有单个实例运行
        private static System.IO.FileStream lockFile;
    }
}
