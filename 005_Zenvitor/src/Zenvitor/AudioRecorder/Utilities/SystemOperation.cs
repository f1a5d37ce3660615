/*
 * SystemOperation logs off, shuts down or restarts Windows. Each method opens the process token,
 * enables SeShutdownPrivilege, then calls ExitWindowsEx with the matching flag. Each returns only
 * the result of that last call.
 */
using System;
using System.Runtime.InteropServices;

namespace Zenvitor.AudioRecorder.Utilities
{
    static class SystemOperation
    {
        private const string SE_SHUTDOWN_NAME = "SeShutdownPrivilege";

        /// <summary>
        /// These are ExitWindowsEx flags and can be combined with OR: EWX_SHUTDOWN | EWX_FORCE is
        /// 0x5.
        /// </summary>
        private const int EWX_LOGOFF   = 0x00000000;
        private const int EWX_SHUTDOWN = 0x00000001;
        private const int EWX_REBOOT   = 0x00000002;
        private const int EWX_FORCE    = 0x00000004;
        private const int EWX_POWEROFF = 0x00000008;
        private const int EWX_FORCEIFHUNG = 0x00000010;

        [DllImport("kernel32.dll", ExactSpelling = true)]
        private static extern IntPtr GetCurrentProcess();

        [DllImport("kernel32.dll", SetLastError = true)]
        private static extern bool CloseHandle(IntPtr hObject);

        [DllImport("advapi32.dll", ExactSpelling = true, SetLastError = true)]
        private static extern bool OpenProcessToken(IntPtr h, int acc, ref IntPtr phtok);

        [DllImport("advapi32.dll", SetLastError = true)]
        private static extern bool LookupPrivilegeValue(string host, string name, ref long pluid);

        //高权限结构
        [StructLayout(LayoutKind.Sequential, Pack = 1)]
        private struct TokPriv1Luid
        {
            public int Count;
            public long Luid;
            public int Attr;
        }

        /// <summary>
        /// Passing 0 and null pointers for the trailing arguments means the previous privilege
        /// state is not returned.
        /// </summary>
        [DllImport("advapi32.dll", ExactSpelling = true, SetLastError = true)]
        //参数列表不同
        private static extern bool AdjustTokenPrivileges(IntPtr htok, bool disall,
        ref TokPriv1Luid newst, int len, IntPtr prev, IntPtr relen);

        [DllImport("user32.dll", CharSet = CharSet.Auto, SetLastError = true)]
        private static extern bool ExitWindowsEx(int flg, int rea);

        private const int SE_PRIVILEGE_ENABLED = 0x00000002;
        private const int TOKEN_QUERY = 0x00000008;
        private const int TOKEN_ADJUST_PRIVILEGES = 0x00000020;

        /// <summary>
        /// 注销计算机
        /// </summary>
        /// <returns>成功与否</returns>
        public static bool LogOff()
        {
            bool ok = false;
            TokPriv1Luid tp = new TokPriv1Luid();
            IntPtr hproc = GetCurrentProcess();
            IntPtr htok = IntPtr.Zero;
            // The token needs adjust and query rights so its privileges can be changed.
            ok = OpenProcessToken(hproc, TOKEN_ADJUST_PRIVILEGES | TOKEN_QUERY, ref htok);
            tp.Count = 1;       //权限数设置为1
            tp.Luid = 0;
            tp.Attr = SE_PRIVILEGE_ENABLED;//将权限设置为允许引用（启用）
            //上一步获得的是 ACCOUNT_ADJUST_PRIVILEGES和 ACCOUNT_QUERY权限
            ok = LookupPrivilegeValue(null, SE_SHUTDOWN_NAME, ref tp.Luid);
            ok = AdjustTokenPrivileges(htok, false, ref tp, 0, IntPtr.Zero, IntPtr.Zero);
            CloseHandle(htok);
            // EWX_LOGOFF is 0, so no other action is combined; the reason code is also 0.
            ok = ExitWindowsEx(EWX_LOGOFF, 0);
            return ok;
        }

        /// <summary>
        /// 将计算机关机
        /// </summary>
        /// <returns>成功与否</returns>
        public static bool ShutDown()
        {
            bool ok = false;
            TokPriv1Luid tp = new TokPriv1Luid();
            IntPtr hproc = GetCurrentProcess();
            IntPtr htok = IntPtr.Zero;
            ok = OpenProcessToken(hproc, TOKEN_ADJUST_PRIVILEGES | TOKEN_QUERY, ref htok);
            tp.Count = 1;       //权限数设置为1
            tp.Luid = 0;
            tp.Attr = SE_PRIVILEGE_ENABLED;//将权限设置为允许引用（启用）
            //上一步获得的是 ACCOUNT_ADJUST_PRIVILEGES和 ACCOUNT_QUERY权限
            ok = LookupPrivilegeValue(null, SE_SHUTDOWN_NAME, ref tp.Luid);
            ok = AdjustTokenPrivileges(htok, false, ref tp, 0, IntPtr.Zero, IntPtr.Zero);
            CloseHandle(htok);
            ok = ExitWindowsEx(EWX_SHUTDOWN, 0);
            return ok;
        }

        /// <summary>
        /// 将计算机重启
        /// </summary>
        /// <returns>成功与否</returns>
        public static bool Reboot()
        {
            bool ok = false;
            TokPriv1Luid tp = new TokPriv1Luid();
            IntPtr hproc = GetCurrentProcess();
            IntPtr htok = IntPtr.Zero;
            ok = OpenProcessToken(hproc, TOKEN_ADJUST_PRIVILEGES | TOKEN_QUERY, ref htok);
            tp.Count = 1;       //权限数设置为1
            tp.Luid = 0;
            tp.Attr = SE_PRIVILEGE_ENABLED;//将权限设置为允许引用（启用）
            //上一步获得的是 ACCOUNT_ADJUST_PRIVILEGES和ACCOUNT_QUERY权限
            ok = LookupPrivilegeValue(null, SE_SHUTDOWN_NAME, ref tp.Luid);
            ok = AdjustTokenPrivileges(htok, false, ref tp, 0, IntPtr.Zero, IntPtr.Zero);
            CloseHandle(htok);
            ok = ExitWindowsEx(EWX_REBOOT, 0);
            return ok;
        }

        /// <summary>
        /// 判断是否是xp及更早系统，要求系统支持GetVersionEx函数
        /// </summary>
        public static bool IsXPorOlder()
        {
            // Major version 6 is Vista, so anything below it is XP, Server 2003 or older.
            return (Environment.OSVersion.Version.Major < 6);
        }
    }
}
