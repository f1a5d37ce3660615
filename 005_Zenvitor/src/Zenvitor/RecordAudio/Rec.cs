using System;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Media;
using Zenvitor.RecordAudio.Controller;

namespace Zenvitor.RecordAudio
{
    /// <summary>
    /// Records one file at a time. Start reads Options; the recording is captured as WAV and, when
    /// it stops, converted with ffmpeg to the format of Options.AudioFormat. Events are raised on
    /// the calling thread, or on the capture thread when a StopAfter limit ends the recording.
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
        private static SilenceCapture capture;
        private static RecOptions running;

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
            lock (syncRoot)
            {
                var o = Options;
                string format = (o.AudioFormat ?? "").ToLower();
                if (RecAudio.AudioDevices == null) code = enumErrorCode.NotInitialized;
                else if (capture != null) code = enumErrorCode.Busy;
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
                string wav = format == "wav" ? o.OutputFile : Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") + ".wav");
                bool low = o.AudioQuality == enumAudioQuality.Low;
                SilenceCapture c = null;
                c = new SilenceCapture(wav, low ? 22050 : 44100, low ? 1 : 2,
                    o.StopType == enumRecStopType.StopAfter ? o.StopForDuration : long.MaxValue, () => OnLimitReached(c));
                try
                {
                    c.Start();
                }
                catch (Exception ex)
                {
                    Logger.Log.e(ex);
                    return enumErrorCode.DeviceFailed;
                }
                capture = c;
                Status = enumRecState.Rec;
            }

            Logger.Log.i("Rec started, " + running.OutputFile);
            if (running.PlaySoundTip) SystemSounds.Beep.Play();
            onStart?.Invoke(running.OutputFile);
            return enumErrorCode.NoneError;
        }

        /// <summary>
        /// Stops the recording; with deleteFile the recorded file is thrown away.
        /// </summary>
        public static void Stop(bool deleteFile)
        {
            SilenceCapture c;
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
                capture.Pause();
                duration = capture.Duration;
                Status = enumRecState.Paused;
            }
            onPaused?.Invoke(duration);
        }

        public static void Resume()
        {
            lock (syncRoot)
            {
                if (capture == null || Status != enumRecState.Paused) return;
                capture.Resume();
                Status = enumRecState.Rec;
            }
            onResume?.Invoke();
        }

        private static void OnLimitReached(SilenceCapture c)
        {
            lock (syncRoot)
            {
                if (capture != c) return;
                capture = null;
            }
            Finish(c, false, enumRecStopType.StopAfter);
        }

        /// <summary>
        /// Completes the WAV, converts it to the output file and raises onStopped, or onError when
        /// the conversion fails. A file shorter than the small-file limit is deleted.
        /// </summary>
        private static void Finish(SilenceCapture c, bool deleteFile, enumRecStopType stopType)
        {
            c.Stop();
            long duration = c.Duration;
            string output = running.OutputFile;
            string error = null;
            if (c.File != output)
            {
                if (!deleteFile) error = Encode(c.File, output, running.AudioQuality);
                File.Delete(c.File);
            }
            bool small = running.AudioEnableDeleteSmallFile && duration < running.AudioDeleteSamllFileSeconds * 1000L;
            if (error == null && (deleteFile || small) && File.Exists(output))
            {
                File.Delete(output);
                deleteFile = true;
            }
            long size = File.Exists(output) ? new FileInfo(output).Length : 0;
            Status = error == null ? enumRecState.Stopped : enumRecState.Error;
            Logger.Log.i(string.Format("Rec stopped, {0}, {1} ms, {2} bytes, deleted {3}.", output, duration, size, deleteFile));

            if (error != null)
            {
                Logger.Log.e(error);
                onError?.Invoke(enumErrorCode.DeviceFailed, error);
                return;
            }
            onStopped?.Invoke(stopType, output, deleteFile, duration, size);
        }

        /// <summary>
        /// Converts the WAV with ffmpeg; the output format follows the file extension. Returns null
        /// on success, else the error.
        /// </summary>
        private static string Encode(string wav, string output, enumAudioQuality quality)
        {
            int kbps = quality == enumAudioQuality.High ? 256 : quality == enumAudioQuality.Low ? 64 : 128;
            var info = new ProcessStartInfo(Config.ffmpegName,
                string.Format("-y -loglevel error -i \"{0}\" -b:a {1}k \"{2}\"", wav, kbps, output))
            {
                UseShellExecute = false,
                CreateNoWindow = true,
                RedirectStandardError = true
            };
            try
            {
                using (Process p = Process.Start(info))
                {
                    string err = p.StandardError.ReadToEnd();
                    p.WaitForExit();
                    return p.ExitCode == 0 && File.Exists(output) ? null : "ffmpeg failed: " + err.Trim();
                }
            }
            catch (Exception ex)
            {
                return "ffmpeg failed: " + ex.Message;
            }
        }
    }
}
