// Stand-in for the Windows Media Player type library as imported by tlbimp (Interop.WMPLib): the
// play states and the parts of the player object (controls, settings, media, errors, network) that
// Zenvitor.AudioPlayer uses. The MediaEngine behind them is a device stand-in: there is no sound
// card, so playing is a clock that runs in real time over the length ffprobe reads.
using System;
using System.Collections.Concurrent;
using System.Diagnostics;
using System.Threading;

namespace WMPLib
{
    public enum WMPPlayState
    {
        wmppsUndefined = 0,
        wmppsStopped = 1,
        wmppsPaused = 2,
        wmppsPlaying = 3,
        wmppsBuffering = 6,
        wmppsMediaEnded = 8,
        wmppsTransitioning = 9,
        wmppsReady = 10
    }

    public interface IWMPControls
    {
        void play();
        void pause();
        void stop();
        double currentPosition { get; set; }
    }

    public interface IWMPSettings
    {
        int volume { get; set; }
        bool mute { get; set; }
    }

    public interface IWMPMedia
    {
        double duration { get; }
    }

    public interface IWMPErrorItem
    {
        int errorCode { get; }
        string errorDescription { get; }
    }

    public interface IWMPError
    {
        int errorCount { get; }
        IWMPErrorItem Item(int dwIndex);
    }

    public interface IWMPNetwork
    {
        int bufferingProgress { get; }
    }

    /// <summary>
    /// One player. Every request is queued and carried out in order on the engine's own thread,
    /// which also raises the state changes, as the control raises them after the call returns.
    /// </summary>
    internal sealed class MediaEngine : IWMPControls, IWMPSettings, IWMPMedia, IWMPError, IWMPNetwork, IWMPErrorItem, IDisposable
    {
        private readonly BlockingCollection<Action> queue = new BlockingCollection<Action>();
        private readonly Action<WMPPlayState> raise;
        private readonly Stopwatch clock = new Stopwatch();
        private readonly Timer endTimer;
        private readonly object sync = new object();
        private WMPPlayState state = WMPPlayState.wmppsUndefined;
        private bool opened;
        private double offset;
        private double length;
        private int buffering;
        private int lastErrorCode;
        private string lastError = string.Empty;

        public MediaEngine(Action<WMPPlayState> raise)
        {
            this.raise = raise;
            this.endTimer = new Timer(delegate { queue.Add(End); });
            Thread thread = new Thread(delegate ()
            {
                foreach (Action action in queue.GetConsumingEnumerable())
                {
                    action();
                }
            });
            thread.IsBackground = true;
            thread.Start();
        }

        public string Url { get; private set; } = string.Empty;

        public void Open(string url)
        {
            url = url ?? string.Empty;
            Url = url;
            queue.Add(delegate
            {
                Halt(0);
                opened = false;
                lastError = string.Empty;
                length = 0;
                Raise(WMPPlayState.wmppsTransitioning);
                bool remote = !(Uri.TryCreate(url, UriKind.Absolute, out Uri uri) && uri.IsFile) && url.Contains("://");
                if (remote)
                {
                    buffering = 0;
                    Raise(WMPPlayState.wmppsBuffering);
                }
                string error;
                try
                {
                    opened = Probe.Audio(url, out length, out error);
                }
                catch (Exception ex)
                {
                    error = ex.Message;
                }
                buffering = 100;
                if (!opened)
                {
                    lastErrorCode = unchecked((int)0x80004005); // E_FAIL
                    lastError = error;
                    Raise(WMPPlayState.wmppsStopped);
                    return;
                }
                Start();
            });
        }

        public void play()
        {
            queue.Add(delegate
            {
                if (opened && (state == WMPPlayState.wmppsPaused || state == WMPPlayState.wmppsStopped))
                {
                    Start();
                }
            });
        }

        public void pause()
        {
            queue.Add(delegate
            {
                if (state == WMPPlayState.wmppsPlaying)
                {
                    Halt(Position);
                    Raise(WMPPlayState.wmppsPaused);
                }
            });
        }

        public void stop()
        {
            queue.Add(delegate
            {
                if (state == WMPPlayState.wmppsPlaying || state == WMPPlayState.wmppsPaused)
                {
                    Halt(0);
                    Raise(WMPPlayState.wmppsStopped);
                }
            });
        }

        public double currentPosition
        {
            get { return Position; }
            set
            {
                queue.Add(delegate
                {
                    bool playing = state == WMPPlayState.wmppsPlaying;
                    Halt(value);
                    if (playing)
                    {
                        Start();
                    }
                });
            }
        }

        public int volume { get; set; } = 100;

        public bool mute { get; set; }

        public double duration
        {
            get { return length; }
        }

        public int errorCount
        {
            get { return string.IsNullOrEmpty(lastError) ? 0 : 1; }
        }

        public IWMPErrorItem Item(int dwIndex)
        {
            return this;
        }

        public int errorCode
        {
            get { return lastErrorCode; }
        }

        public string errorDescription
        {
            get { return lastError; }
        }

        public int bufferingProgress
        {
            get { return buffering; }
        }

        /// <summary>
        /// Seconds played: the position where the clock last started plus the time it has run.
        /// </summary>
        private double Position
        {
            get
            {
                lock (sync)
                {
                    double position = offset + clock.Elapsed.TotalSeconds;
                    return length > 0 ? Math.Min(position, length) : position;
                }
            }
        }

        private void Start()
        {
            lock (sync)
            {
                clock.Restart();
            }
            ScheduleEnd();
            Raise(WMPPlayState.wmppsPlaying);
        }

        private void Halt(double position)
        {
            endTimer.Change(Timeout.Infinite, Timeout.Infinite);
            lock (sync)
            {
                clock.Reset();
                offset = position;
            }
        }

        /// <summary>
        /// Wakes End when the rest of the media's length has passed; a live stream (no length) plays
        /// until stopped.
        /// </summary>
        private void ScheduleEnd()
        {
            if (length > 0)
            {
                endTimer.Change(TimeSpan.FromMilliseconds(Math.Ceiling((length - Position) * 1000) + 1), Timeout.InfiniteTimeSpan);
            }
        }

        /// <summary>
        /// The end timer fired: the media ended if it is still playing and its length has passed;
        /// a wake that came early waits for the rest.
        /// </summary>
        private void End()
        {
            if (state != WMPPlayState.wmppsPlaying)
            {
                return;
            }
            if (Position < length)
            {
                ScheduleEnd();
                return;
            }
            Halt(0);
            Raise(WMPPlayState.wmppsMediaEnded);
            Raise(WMPPlayState.wmppsStopped);
        }

        private void Raise(WMPPlayState newState)
        {
            state = newState;
            raise(newState);
        }

        public void Dispose()
        {
            endTimer.Dispose();
            queue.CompleteAdding();
        }
    }
}
