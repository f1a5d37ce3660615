// Stand-in for libZPlay (the managed libZPlay.ZPlay class over the native libzplay.dll decoder and
// wave-out player), with the members Zenvitor.AudioPlayer calls. It is a device stand-in: there is
// no sound card, so a file is opened by reading its length with ffprobe and playing is a clock that
// runs in real time until that length has passed.
using System.Diagnostics;

namespace libZPlay
{
    public enum TStreamFormat
    {
        sfAutodetect = 1000
    }

    public enum TTimeFormat
    {
        tfSecond = 2
    }

    public enum TSeekMethod
    {
        smFromBeginning = 1
    }

    public struct TStreamTime
    {
        public uint sec;
    }

    public struct TStreamInfo
    {
        public TStreamTime Length;
    }

    public struct TStreamStatus
    {
        public bool fPlay;
        public bool fPause;
    }

    public class ZPlay
    {
        private readonly Stopwatch clock = new Stopwatch();
        private readonly object sync = new object();
        private bool opened;
        private bool paused;
        private double offset;
        private double length;
        private string error = string.Empty;

        /// <summary>
        /// No sound card: the level is accepted and has nothing to act on.
        /// </summary>
        public bool SetPlayerVolume(int LeftVolume, int RightVolume)
        {
            return true;
        }

        /// <summary>
        /// The levels are ignored and true comes back, while libZPlay sets the sound card's master
        /// volume.
        /// </summary>
        public bool SetMasterVolume(int LeftVolume, int RightVolume)
        {
            return true;
        }

        /// <summary>
        /// nFormat is ignored and ffprobe always detects the format, while libZPlay uses a format
        /// other than sfAutodetect to pick the decoder.
        /// </summary>
        public bool OpenFile(string FileName, TStreamFormat nFormat)
        {
            Close();
            opened = WMPLib.Probe.Audio(FileName, out length, out error);
            return opened;
        }

        public void GetStreamInfo(ref TStreamInfo pInfo)
        {
            pInfo.Length.sec = (uint)length;
        }

        public bool StartPlayback()
        {
            if (!opened)
            {
                error = "No file is open.";
                return false;
            }
            lock (sync)
            {
                offset = 0;
                paused = false;
                clock.Restart();
            }
            return true;
        }

        public bool PausePlayback()
        {
            lock (sync)
            {
                if (!clock.IsRunning)
                {
                    return false;
                }
                offset = Position();
                clock.Reset();
                paused = true;
            }
            return true;
        }

        public bool ResumePlayback()
        {
            lock (sync)
            {
                if (!paused)
                {
                    return false;
                }
                paused = false;
                clock.Restart();
            }
            return true;
        }

        public bool StopPlayback()
        {
            lock (sync)
            {
                clock.Reset();
                offset = 0;
                paused = false;
            }
            return true;
        }

        public bool Close()
        {
            StopPlayback();
            opened = false;
            length = 0;
            return true;
        }

        /// <summary>
        /// TimeFormat and MoveMethod are ignored, so pTime.sec is always read as seconds from the
        /// start, while libZPlay also seeks by other units and from the end or the current
        /// position.
        /// </summary>
        public bool Seek(TTimeFormat TimeFormat, ref TStreamTime pTime, TSeekMethod MoveMethod)
        {
            lock (sync)
            {
                if (!opened || pTime.sec > length)
                {
                    return false;
                }
                offset = pTime.sec;
                if (clock.IsRunning)
                {
                    clock.Restart();
                }
            }
            return true;
        }

        /// <summary>
        /// Playing ends by itself once the file's length has passed.
        /// </summary>
        public void GetStatus(ref TStreamStatus pStatus)
        {
            lock (sync)
            {
                if (clock.IsRunning && Position() >= length)
                {
                    clock.Reset();
                    offset = 0;
                }
                pStatus.fPlay = clock.IsRunning;
                pStatus.fPause = paused;
            }
        }

        public void GetPosition(ref TStreamTime pTime)
        {
            lock (sync)
            {
                pTime.sec = (uint)Position();
            }
        }

        public string GetError()
        {
            return error;
        }

        private double Position()
        {
            double position = offset + clock.Elapsed.TotalSeconds;
            return position < length ? position : length;
        }
    }
}
