/*
 * The user32 calls the program makes: DPI awareness and the screen DPI (DpiProcessor) and global
 * hotkeys (HotkeyProcessor). Under Mono the library comes from the stand-in stubs/native/user32.c,
 * built as libuser32.so beside the exe.
 */
using System;
using System.Runtime.InteropServices;

namespace Zenvitor.WinAPI
{
    public static class User32
    {
        [DllImport("user32.dll")]
        public static extern bool SetProcessDPIAware();

        [DllImport("user32.dll")]
        public static extern IntPtr GetDC(IntPtr hWnd);

        [DllImport("user32.dll")]
        public static extern int ReleaseDC(IntPtr hWnd, IntPtr hDC);

        /// <summary>
        /// Index 88 is LOGPIXELSX and 90 is LOGPIXELSY. It lives in gdi32; under Mono App.config
        /// maps gdi32 to the same stand-in.
        /// </summary>
        [DllImport("gdi32.dll")]
        public static extern int GetDeviceCaps(IntPtr hDC, int index);

        [DllImport("user32.dll", SetLastError = true)]
        public static extern bool RegisterHotKey(IntPtr hWnd, int id, uint fsModifiers, uint vk);

        [DllImport("user32.dll", SetLastError = true)]
        public static extern bool UnregisterHotKey(IntPtr hWnd, int id);
    }
}
