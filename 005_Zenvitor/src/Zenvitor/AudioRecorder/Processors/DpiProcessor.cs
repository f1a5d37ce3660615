/*
 * Scales pixel measurements for the interface by the ratio of the screen DPI to the 96 DPI
 * baseline. The static constructor runs once, before any member is used. It first marks the
 * process DPI-aware and only then reads the system DPI, because a process that is not DPI-aware
 * can be told 96 by Windows. Every GetScaled overload uses the same two factors and the Scaled
 * flag, and returns its input unchanged when Scaled is false. Results are truncated to int, so at
 * 150% a value of 15 becomes 22.
 */
using System;
using Zenvitor.WinAPI;

namespace Zenvitor.AudioRecorder.Processors
{
    public class DpiProcessor
    {
        static DpiProcessor()
        {
            SetDpiAware();
            GetSystemDpi();
        }

        /// <summary>
        /// The defaults describe an unscaled 96 DPI screen with factors of 1. They stay in effect
        /// if GetSystemDpi cannot obtain a device context.
        /// </summary>
        private static float dpiX = 96, dpiY = 96, dpiScaleFactorX = 1, dpiScaleFactorY = 1;
        /// <summary>
        /// Guards SetDpiAware so the system call is made at most once per process, even when
        /// callers invoke it again after the static constructor has already done so.
        /// </summary>
        private static bool dpiAware = false;

        /// <summary>
        /// Only GetSystemDpi sets this flag. It is true only when the horizontal DPI is above 96,
        /// and it is this flag, not NeedDpiAdjust, that decides whether the GetScaled methods
        /// scale.
        /// </summary>
        public static bool Scaled
        {
            get;
            private set;
        }

        private static float DpiScaleFactorX
        {
            get { return dpiScaleFactorX; }
            set { dpiScaleFactorX = value; }
        }

        private static float DpiScaleFactorY
        {
            get { return dpiScaleFactorY; }
            set { dpiScaleFactorY = value; }
        }

        /// <summary>
        /// True whenever either factor differs from 1, which includes DPI below 96, so this can be
        /// true while Scaled is false.
        /// </summary>
        public static bool NeedDpiAdjust
        {
            get
            {
                return DpiScaleFactorX != 1 || DpiScaleFactorY != 1;
            }
        }

        public static void SetDpiAware()
        {
            if (!dpiAware)
            {
                // SetProcessDPIAware exists from version 6 of Windows onward. On older versions
                // the call is skipped, but the flag is still set so the check is not repeated.
                if (Environment.OSVersion.Version.Major >= 6)
                {
                    User32.SetProcessDPIAware();
                }
                dpiAware = true;
            }
        }

        /// <summary>
        /// return scaled value of val [X or Y you specified] if the system is scaled
        /// else return val
        /// </summary>
        /// <param name="val"></param>
        /// <returns></returns>
        public static int GetScaledValue(int val, ScaleXY scaleXY)
        {
            if (!Scaled)
            {
                return val;
            }
            if (scaleXY == ScaleXY.X)
            {
                // Example: at 120 DPI the factor is 1.25, so 10 gives 12.5, which the cast
                // truncates to 12.
                return (int)(val * DpiScaleFactorX);
            }
            else
            {
                return (int)(val * DpiScaleFactorY);
            }
        }

        /// <summary>
        /// return scaled value of val [X or Y you specified] if the system is scaled
        /// else return val
        /// </summary>
        /// <param name="val"></param>
        /// <returns></returns>
        public static float GetScaledValue(float val, ScaleXY scaleXY)
        {
            if (!Scaled)
            {
                return val;
            }
            if (scaleXY == ScaleXY.X)
            {
                return val * DpiScaleFactorX;
            }
            else
            {
                return val * DpiScaleFactorY;
            }
        }

        /// <summary>
        /// return scaled value of pt if the system is scaled
        /// else return pt
        /// </summary>
        /// <param name="pt"></param>
        /// <returns></returns>
        public static System.Drawing.Point GetScaledPoint(System.Drawing.Point pt)
        {
            if (!Scaled)
            {
                return pt;
            }
            return new System.Drawing.Point((int)(pt.X * DpiScaleFactorX), (int)(pt.Y * DpiScaleFactorY));
        }

        /// <summary>
        /// return scaled point
        /// </summary>
        /// <param name="x"></param>
        /// <param name="y"></param>
        /// <returns></returns>
        public static System.Drawing.Point GetScaledPoint(int x, int y)
        {
            if (!Scaled)
            {
                return new System.Drawing.Point(x, y);
            }
            return new System.Drawing.Point((int)(x * DpiScaleFactorX), (int)(y * DpiScaleFactorY));
        }

        public static System.Drawing.Size GetScaledSize(System.Drawing.Size val)
        {
            if (!Scaled)
            {
                return val;
            }
            return new System.Drawing.Size((int)(val.Width * DpiScaleFactorX), (int)(val.Height * DpiScaleFactorY));
        }

        /// <summary>
        /// return scaled size
        /// </summary>
        /// <param name="width"></param>
        /// <param name="height"></param>
        /// <returns></returns>
        public static System.Drawing.Size GetScaledSize(int width, int height)
        {
            if (!Scaled)
            {
                return new System.Drawing.Size(width, height);
            }
            return new System.Drawing.Size((int)(width * DpiScaleFactorX), (int)(height * DpiScaleFactorY));
        }

        public static System.Windows.Forms.Padding GetScaledPadding(System.Windows.Forms.Padding val)
        {
            if (!Scaled)
            {
                return val;
            }
            // Left and Right use the X factor and Top and Bottom use the Y factor, and each side
            // is truncated separately.
            return new System.Windows.Forms.Padding((int)(val.Left * DpiScaleFactorX), (int)(val.Top * DpiScaleFactorY),
                (int)(val.Right * DpiScaleFactorX), (int)(val.Bottom * DpiScaleFactorY));
        }

        /// <summary>
        /// return scaled padding
        /// </summary>
        /// <param name="left"></param>
        /// <param name="top"></param>
        /// <param name="right"></param>
        /// <param name="bottom"></param>
        /// <returns></returns>
        public static System.Windows.Forms.Padding GetScaledPadding(int left, int top, int right, int bottom)
        {
            if (!Scaled)
            {
                return new System.Windows.Forms.Padding(left, top, right, bottom);
            }
            return new System.Windows.Forms.Padding((int)(left * DpiScaleFactorX), (int)(top * DpiScaleFactorY),
                (int)(right * DpiScaleFactorX), (int)(bottom * DpiScaleFactorY));
        }

        /// <summary>
        /// Get system DPI
        /// </summary>
        private static void GetSystemDpi()
        {
            // Gets a device context for the whole screen by passing a null window. It is released
            // in the finally block, so a failure while reading still frees it.
            IntPtr hDC = User32.GetDC(IntPtr.Zero);
            if (hDC != IntPtr.Zero)
            {
                try
                {
                    dpiX = User32.GetDeviceCaps(hDC, 88);
                    dpiY = User32.GetDeviceCaps(hDC, 90);
                    // Dividing by the 96 baseline gives the factor, e.g. 144 gives 1.5 and 96
                    // gives 1.
                    DpiScaleFactorX = (dpiX / 96);
                    DpiScaleFactorY = (dpiY / 96);
                    // At exactly 96 the factors are 1 and Scaled stays false, so every GetScaled
                    // call returns its input untouched.
                    Scaled = dpiX > 96;
                }
                finally
                {
                    User32.ReleaseDC(IntPtr.Zero, hDC);
                }
            }
        }
    }
}
