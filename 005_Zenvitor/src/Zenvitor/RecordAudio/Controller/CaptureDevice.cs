/*
 * Stand-in for capturing from the sound card: the stand-in devices (Devices) have no sound, so this
 * delivers, in real time, 16-bit PCM at the asked sample rate and channel count, in blocks of about
 * 100 ms, to the callback given to Start. What the devices "hear" is chosen by the environment
 * setting ZENVITOR_CAPTURE: "silence" (the default), "tone" (a steady tone: 440 Hz from a playback
 * device, 880 Hz from a microphone, both mixed when both are recorded) or "tone:ON,OFF", the tone
 * for ON ms then silence for OFF ms, over and over, so that skipping and splitting at silences can
 * be tried.
 */
using System;
using System.Diagnostics;
using System.Threading;

namespace Zenvitor.RecordAudio.Controller
{
    internal class CaptureDevice
    {
        private readonly int sampleRate;
        private readonly int channels;
        private readonly double[] frequencies;
        private readonly Action<byte[], int> onData;
        private readonly Stopwatch watch = new Stopwatch();
        private readonly long toneOnMs;
        private readonly long toneOffMs;
        private Thread thread;
        private long framesSent;
        private volatile bool stopping;

        public CaptureDevice(RecAudio.AudioDevice[] devices, int sampleRate, int channels, Action<byte[], int> onData)
        {
            this.sampleRate = sampleRate;
            this.channels = channels;
            this.onData = onData;
            this.frequencies = Array.ConvertAll(devices, d => d.Type == enumAudioDeviceType.PlayBack ? 440.0 : 880.0);

            string signal = (Environment.GetEnvironmentVariable("ZENVITOR_CAPTURE") ?? "silence").Trim().ToLower();
            toneOnMs = signal.StartsWith("tone") ? long.MaxValue : 0;
            string[] pattern = signal.StartsWith("tone:") ? signal.Substring(5).Split(',') : new string[0];
            if (pattern.Length == 2 && long.TryParse(pattern[0], out long on) && long.TryParse(pattern[1], out long off))
            {
                toneOnMs = on;
                toneOffMs = off;
            }
        }

        public bool IsCaptureThread
        {
            get { return Thread.CurrentThread == thread; }
        }

        public void Start()
        {
            watch.Start();
            thread = new Thread(Run) { IsBackground = true, Name = "CaptureDevice" };
            thread.Start();
        }

        /// <summary>
        /// Ends the delivery; from the callback itself it only asks the thread to end.
        /// </summary>
        public void Stop()
        {
            stopping = true;
            if (thread != null && !IsCaptureThread)
            {
                thread.Join();
            }
        }

        private void Run()
        {
            while (!stopping)
            {
                Thread.Sleep(100);
                long due = watch.ElapsedMilliseconds * sampleRate / 1000 - framesSent;
                if (due <= 0 || stopping) continue;
                byte[] block = new byte[due * channels * 2];
                for (long f = 0; f < due; f++)
                {
                    short sample = Sample(framesSent + f);
                    for (int c = 0; c < channels; c++)
                    {
                        long i = (f * channels + c) * 2;
                        block[i] = (byte)sample;
                        block[i + 1] = (byte)(sample >> 8);
                    }
                }
                framesSent += due;
                onData(block, block.Length);
            }
        }

        private short Sample(long frame)
        {
            long ms = frame * 1000 / sampleRate;
            if (toneOnMs == 0 || (toneOffMs > 0 && ms % (toneOnMs + toneOffMs) >= toneOnMs))
            {
                return 0;
            }
            double t = (double)frame / sampleRate, v = 0;
            foreach (double frequency in frequencies)
            {
                v += Math.Sin(2 * Math.PI * frequency * t) * 8000;
            }
            return (short)v;
        }
    }
}
