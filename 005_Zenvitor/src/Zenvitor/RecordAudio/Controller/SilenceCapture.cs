/*
 * Stand-in for capturing from the sound card: the stand-in devices (Devices) deliver silence, so
 * while it runs this writes silent 16-bit PCM in real time to a WAV file at the asked sample rate
 * and channel count. Paused time is not recorded. When a time limit is set, the capture ends itself
 * there and calls back on its own thread.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Text;
using System.Threading;

namespace Zenvitor.RecordAudio.Controller
{
    internal class SilenceCapture
    {
        private readonly int sampleRate;
        private readonly int channels;
        private readonly long limitMs;
        private readonly Action onLimitReached;
        private readonly Stopwatch watch = new Stopwatch();
        private FileStream stream;
        private Thread thread;
        private long dataBytes;
        private volatile bool stopping;

        public SilenceCapture(string wavFile, int sampleRate, int channels, long limitMs, Action onLimitReached)
        {
            File = wavFile;
            this.sampleRate = sampleRate;
            this.channels = channels;
            this.limitMs = limitMs;
            this.onLimitReached = onLimitReached;
        }

        public string File { get; private set; }

        /// <summary>
        /// Milliseconds recorded so far.
        /// </summary>
        public long Duration
        {
            get { return Math.Min(watch.ElapsedMilliseconds, limitMs); }
        }

        private int BlockAlign
        {
            get { return channels * 2; }
        }

        public void Start()
        {
            stream = new FileStream(File, FileMode.Create, FileAccess.Write, FileShare.Read);
            WriteHeader();
            watch.Start();
            thread = new Thread(Run) { IsBackground = true, Name = "SilenceCapture" };
            thread.Start();
        }

        public void Pause()
        {
            watch.Stop();
        }

        public void Resume()
        {
            watch.Start();
        }

        /// <summary>
        /// Ends the capture and completes the WAV file. May be called from the limit callback.
        /// </summary>
        public void Stop()
        {
            stopping = true;
            if (Thread.CurrentThread != thread)
            {
                thread.Join();
            }
            watch.Stop();
            WriteUpTo(Duration);
            stream.Position = 0;
            WriteHeader();
            stream.Close();
        }

        private void Run()
        {
            while (!stopping)
            {
                Thread.Sleep(100);
                if (Duration >= limitMs)
                {
                    watch.Stop();
                    onLimitReached();
                    return;
                }
                WriteUpTo(Duration);
            }
        }

        private void WriteUpTo(long ms)
        {
            long target = ms * sampleRate / 1000 * BlockAlign;
            if (target > dataBytes)
            {
                byte[] silence = new byte[target - dataBytes];
                stream.Write(silence, 0, silence.Length);
                dataBytes = target;
            }
        }

        private void WriteHeader()
        {
            var w = new BinaryWriter(stream, Encoding.ASCII, true);
            w.Write(Encoding.ASCII.GetBytes("RIFF"));
            w.Write((int)(36 + dataBytes));
            w.Write(Encoding.ASCII.GetBytes("WAVEfmt "));
            w.Write(16);
            w.Write((short)1);
            w.Write((short)channels);
            w.Write(sampleRate);
            w.Write(sampleRate * BlockAlign);
            w.Write((short)BlockAlign);
            w.Write((short)16);
            w.Write(Encoding.ASCII.GetBytes("data"));
            w.Write((int)dataBytes);
            w.Flush();
            stream.Seek(0, SeekOrigin.End);
        }
    }
}
