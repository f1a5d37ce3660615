/*
 * Stand-in for the maker's sign-in (passport / VIP account) service, which can't be had here: it
 * always answers "not signed in, no paid time" (Duration 0) and never contacts a server.
 */
using System;

namespace Zenvitor.CommUtilities.Native.Passport
{
    public class Passport
    {
        private static readonly Passport s_instance = new Passport();

        public static Passport Instance
        {
            get { return s_instance; }
        }

        /// <summary>
        /// Window that owns the service's dialogs.
        /// </summary>
        public IntPtr OwnerHandle { get; private set; }

        /// <summary>
        /// VIP seconds left.
        /// </summary>
        public double Duration { get; private set; }

        public static void UIInit(IntPtr hwnd, bool b)
        {
            s_instance.OwnerHandle = hwnd;
        }

        public void RefreshVipInfoFromServer()
        {
            Duration = 0;
        }
    }
}

namespace Zenvitor.CommUtilities.Native.Passport.EventArgs
{
    /// <summary>
    /// Arguments of the account's passport events: the VIP seconds left.
    /// </summary>
    public class PassportEventArgs : System.EventArgs
    {
        public PassportEventArgs(double duration)
        {
            Duration = duration;
        }

        public double Duration { get; private set; }
    }
}
