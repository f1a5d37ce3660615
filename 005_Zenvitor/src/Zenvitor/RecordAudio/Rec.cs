using System;
using System.Collections.Generic;
using System.Linq;
using System.Media;
using Zenvitor.RecordAudio.Controller;

namespace Zenvitor.RecordAudio
{
    /// <summary>
    /// Records one recording at a time. Start reads Options and opens the capture device of the
    /// chosen input; RecFileWriter writes what it delivers into the output file(s), WAV directly,
    /// other formats converted with ffmpeg as each file closes. Events are raised on the calling
    /// thread, or on the capture thread when a StopAfter limit ends the recording.
    /// </summary>
    public static class Rec
    {
        public delegate void onStartEventHandler(string outputFile);
        public delegate void onStoppedEventHandler(enumRecStopType stopType, string outputFile, bool fileDeleted, long duration, long size);
        public delegate void onErrorEventHandler(enumErrorCode errorCode, string message);
        public delegate void onPausedEventHandler(long millisecond);
        public delegate void onResumeEventHandler();

        public static event onStartEventHandler onStart;
        public static event onStoppedEventHandler onStopped;
        public static event onErrorEventHandler onError;
        public static event onPausedEventHandler onPaused;
        public static event onResumeEventHandler onResume;

        private static readonly object syncRoot = new object();
        private static CaptureDevice capture;
        private static RecFileWriter writer;

        public static RecOptions Options { get; } = new RecOptions();

        public static enumRecState Status { get; private set; } = enumRecState.Stopped;

        /// <summary>
        /// Scans the devices; RecAudio.AudioDevices is filled afterwards.
        /// </summary>
        public static void Init()
        {
            RecAudio.AudioDevices = Devices.Scan();
            Logger.Log.i(string.Format("Rec initialized, {0} devices.", RecAudio.AudioDevices.Length));
        }

        public static void Release()
        {
            RecAudio.StopDevice();
            RecAudio.AudioDevices = null;
        }

        public static enumErrorCode Start()
        {
            enumErrorCode code = enumErrorCode.NoneError;
            RecOptions running;
            lock (syncRoot)
            {
                var o = Options;
                string format = (o.AudioFormat ?? "").ToLower();
                if (RecAudio.AudioDevices == null) code = enumErrorCode.NotInitialized;
                else if (capture != null || writer != null) code = enumErrorCode.Busy;
                else if (string.IsNullOrEmpty(o.OutputFile)) code = enumErrorCode.InvalidOutput;
                else if (!RecAudio.OutputFormats.Contains(format)) code = enumErrorCode.InvalidFormat;
                else if ((o.AudioInput != enumAudioInput.Microphone && o.AudioSystemDevice == null)
                    || (o.AudioInput != enumAudioInput.SystemSound && o.AudioMicrophoneDevice == null)) code = enumErrorCode.NoDevice;
                if (code != enumErrorCode.NoneError)
                {
                    Logger.Log.w("Rec not started, " + code.ToString());
                    return code;
                }

                running = o.Copy();
                bool low = o.AudioQuality == enumAudioQuality.Low;
                var devices = new List<RecAudio.AudioDevice>();
                if (o.AudioInput != enumAudioInput.Microphone) devices.Add(o.AudioSystemDevice);
                if (o.AudioInput != enumAudioInput.SystemSound) devices.Add(o.AudioMicrophoneDevice);
                RecFileWriter w = new RecFileWriter(running, low ? 22050 : 44100, low ? 1 : 2);
                CaptureDevice c = null;
                c = new CaptureDevice(devices.ToArray(), low ? 22050 : 44100, low ? 1 : 2, (data, count) => OnData(c, data, count));
                try
                {
                    w.Open();
                    c.Start();
                }
                catch (Exception ex)
                {
                    Logger.Log.e(ex);
                    w.Close(true);
                    return enumErrorCode.DeviceFailed;
                }
                capture = c;
                writer = w;
                Status = enumRecState.Rec;
            }

            Logger.Log.i(string.Format("Rec started, {0}, input {1}, quality {2}.", running.OutputFile, running.AudioInput, running.AudioQuality));
            if (running.PlaySoundTip) SystemSounds.Beep.Play();
            onStart?.Invoke(running.OutputFile);
            return enumErrorCode.NoneError;
        }

        /// <summary>
        /// Stops the recording; with deleteFile the recorded file is thrown away.
        /// </summary>
        public static void Stop(bool deleteFile)
        {
            CaptureDevice c;
            lock (syncRoot)
            {
                c = capture;
                capture = null;
            }
            if (c != null) Finish(c, deleteFile, enumRecStopType.NoStop);
        }

        public static void Pause()
        {
            long duration;
            lock (syncRoot)
            {
                if (capture == null || Status != enumRecState.Rec) return;
                duration = writer.Duration;
                Status = enumRecState.Paused;
            }
            onPaused?.Invoke(duration);
        }

        public static void Resume()
        {
            lock (syncRoot)
            {
                if (capture == null || Status != enumRecState.Paused) return;
                Status = enumRecState.Rec;
            }
            onResume?.Invoke();
        }

        /// <summary>
        /// A block from the capture device: written unless paused; once the StopAfter limit is
        /// reached the recording ends here, on the capture thread.
        /// </summary>
        private static void OnData(CaptureDevice c, byte[] data, int count)
        {
            lock (syncRoot)
            {
                if (capture != c) return;
                if (Status == enumRecState.Paused) return;
                writer.Write(data, count);
                if (!writer.LimitReached) return;
                capture = null;
            }
            Finish(c, false, enumRecStopType.StopAfter);
        }

        /// <summary>
        /// Ends the capture, closes the last file (converting it) and raises onStopped with the
        /// recorded milliseconds and the size of the files kept, or onError when writing or
        /// converting failed.
        /// </summary>
        private static void Finish(CaptureDevice c, bool deleteFile, enumRecStopType stopType)
        {
            c.Stop();
            RecFileWriter w;
            lock (syncRoot)
            {
                w = writer;
                w.Close(deleteFile);
                writer = null;
                Status = w.Error == null ? enumRecState.Stopped : enumRecState.Error;
            }
            string output = w.Files[w.Files.Count - 1];
            Logger.Log.i(string.Format("Rec stopped, {0} file(s), last {1}, {2} ms, {3} bytes, deleted {4}.", w.Files.Count, output, w.Duration, w.Size, w.LastFileDeleted));

            if (w.Error != null)
            {
                Logger.Log.e(w.Error);
                onError?.Invoke(enumErrorCode.DeviceFailed, w.Error);
                return;
            }
            onStopped?.Invoke(stopType, output, w.LastFileDeleted, w.Duration, w.Size);
        }
    }
}
