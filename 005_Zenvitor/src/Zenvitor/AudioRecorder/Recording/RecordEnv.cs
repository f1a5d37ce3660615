/*
 * Keeps the recording environment in one static place: it initializes and releases the Rec engine,
 * validates the recording settings in AppConfig, and picks the playback and microphone devices.
 * InitRecorder must run before HasPlaybackDevice and HasRecordingDevice mean anything; it fills
 * empty settings and scans the device list. The Using* properties repair any setting that matches
 * no known value by writing the default back, so reading them can change AppConfig. Device
 * properties prefer a device the user chose and otherwise fall back to the default device of that
 * type.
 */
using System;
using Zenvitor.RecordAudio;
using log4net;

namespace Zenvitor.AudioRecorder.Recording
{
    public static class RecordEnv
    {
        static ILog log = LogManager.GetLogger(typeof(RecordEnv));

        /// <summary>
        /// Set only after Rec.Init, the config step and the device scan all succeed, so a failed
        /// attempt is retried by the next InitRecorder call.
        /// </summary>
        private static bool initialized = false;

        /// <summary>
        /// Null means no user choice; the getters then search for the default device.
        /// </summary>
        private static RecAudio.AudioDevice customUsingSystemSoundDevice = null;
        private static RecAudio.AudioDevice customUsingMicrophoneDevice = null;
        /// <summary>
        /// Returns an empty array instead of null, so callers can loop over it without a check; the
        /// string lists below do the same.
        /// </summary>
        public static RecAudio.AudioDevice[] AudioDevices
        {
            get
            {
                if (RecAudio.AudioDevices == null) return new RecAudio.AudioDevice[] { };

                return RecAudio.AudioDevices;
            }
        }

        /// <summary>
        /// Both flags are set only by InitAudioDeviceStatus and read false until InitRecorder has
        /// run.
        /// </summary>
        public static bool HasPlaybackDevice
        {
            get;
            private set;
        }

        public static bool HasRecordingDevice
        {
            get;
            private set;
        }

        /// <summary>
        /// Returns the custom device if one was set, otherwise the first non-null playback device
        /// marked IsDefault, or null when there is none. Assigning null drops the custom choice.
        /// </summary>
        public static RecAudio.AudioDevice UsingSystemSoundDevice
        {
            get
            {
                if (customUsingSystemSoundDevice != null) return customUsingSystemSoundDevice;

                var audioDevices = AudioDevices;
                foreach (var deviceItem in audioDevices)
                {
                    if (deviceItem == null || deviceItem.Type != enumAudioDeviceType.PlayBack) continue;
                    if (deviceItem.IsDefault) return deviceItem;
                }

                return null;
            }
            set
            {
                customUsingSystemSoundDevice = value;
                if (log.IsInfoEnabled) log.InfoFormat("Custom set system sound device to {0}.", value != null ? value.ToString() : "null");
            }
        }

        public static bool IsUsingCustomSystemSoundDevice
        {
            get
            {
                return (customUsingSystemSoundDevice != null);
            }
        }

        /// <summary>
        /// Uses the same lookup as UsingSystemSoundDevice, but over Record-type devices.
        /// </summary>
        public static RecAudio.AudioDevice UsingMicrophoneDevice
        {
            get
            {
                if (customUsingMicrophoneDevice != null) return customUsingMicrophoneDevice;

                var audioDevices = AudioDevices;
                foreach (var deviceItem in audioDevices)
                {
                    if (deviceItem == null || deviceItem.Type != enumAudioDeviceType.Record) continue;
                    if (deviceItem.IsDefault) return deviceItem;
                }

                return null;
            }
            set
            {
                customUsingMicrophoneDevice = value;
                if (log.IsInfoEnabled) log.InfoFormat("Custom set microphone device to {0}.", value != null ? value.ToString() : "null");
            }
        }

        public static bool IsUsingCustomMicrophoneDevice
        {
            get
            {
                return (customUsingMicrophoneDevice != null);
            }
        }

        /// <summary>
        /// Matches the setting against enum names exactly, case included; an unknown or empty value
        /// is replaced in AppConfig by RecAudio's default input, which is also returned.
        /// </summary>
        public static enumAudioInput UsingAudioInput
        {
            get
            {
                var values = Enum.GetValues(typeof(enumAudioInput)) as enumAudioInput[];
                foreach (var value in values)
                {
                    if (value.ToString() == AppConfig.RecAudioInput) return value;
                }

                AppConfig.RecAudioInput = RecAudio.DefaultOptions.Input.ToString();
                return RecAudio.DefaultOptions.Input;
            }
        }

        public static enumAudioQuality UsingAudioQuality
        {
            get
            {
                var values = Enum.GetValues(typeof(enumAudioQuality)) as enumAudioQuality[];
                foreach (var value in values)
                {
                    if (value.ToString() == AppConfig.RecAudioQuality) return value;
                }

                AppConfig.RecAudioQuality = RecAudio.DefaultOptions.Quality.ToString();
                return RecAudio.DefaultOptions.Quality;
            }
        }

        /// <summary>
        /// Upper-cases each available format but not the setting, so only an upper-case setting can
        /// match; for example, list entry mp3 matches the setting MP3, and mp3 is returned. With no
        /// match, or an empty list, the setting becomes MP3.
        /// </summary>
        public static string UsingAudioFormat
        {
            get
            {
                foreach (var value in AudioFormats)
                {
                    if (value.ToUpper() == AppConfig.RecAudioFormat) return value;
                }

                AppConfig.RecAudioFormat = "MP3";
                return AppConfig.RecAudioFormat;
            }
        }

        public static string[] AudioInputs
        {
            get
            {
                if (RecAudio.AudioInputs == null) return new string[] { };

                return RecAudio.AudioInputs;
            }
        }

        public static string[] AudioQualities
        {
            get
            {
                if (RecAudio.AudioQualitys == null) return new string[] { };

                return RecAudio.AudioQualitys;
            }
        }

        public static string[] AudioFormats
        {
            get
            {
                if (RecAudio.OutputFormats == null) return new string[] { };

                return RecAudio.OutputFormats;
            }
        }

        public static void InitRecorder()
        {
            if (initialized) return;

            try
            {
                Rec.Init();
                InitRecConfig();
                InitAudioDeviceStatus();
                initialized = true;
            }
            catch (Exception ex)
            {
                if (log.IsErrorEnabled) log.ErrorFormat("Failed to init Rec, {0}.", ex.Message);
            }
        }

        /// <summary>
        /// initialized is cleared only when Release does not throw.
        /// </summary>
        public static void Uninitialize()
        {
            try
            {
                Rec.Release();
                initialized = false;
            }
            catch (Exception ex)
            {
                if (log.IsErrorEnabled) log.ErrorFormat("Failed to release Rec, {0}.", ex.Message);
            }
        }

        /// <summary>
        /// Replaces only empty settings; a non-empty but unknown value is corrected later by the
        /// Using* getters.
        /// </summary>
        private static void InitRecConfig()
        {
            if (AppConfig.RecAudioFormat == "")
            {
                AppConfig.RecAudioFormat = "MP3";
            }
            if (AppConfig.RecAudioQuality == "")
            {
                AppConfig.RecAudioQuality = RecAudio.DefaultOptions.Quality.ToString();
            }
            if (AppConfig.RecAudioInput == "")
            {
                AppConfig.RecAudioInput = RecAudio.DefaultOptions.Input.ToString();
            }
        }

        /// <summary>
        /// Resets both flags to false first, so a repeated scan reflects the current devices, and
        /// stops once one device of each type is found.
        /// </summary>
        private static void InitAudioDeviceStatus()
        {
            var hasPlayback = false;
            var hasRecord = false;
            HasRecordingDevice = hasRecord;
            HasPlaybackDevice = hasPlayback;

            var audioDevices = AudioDevices;
            foreach (var deviceItem in audioDevices)
            {
                if (deviceItem != null)
                {
                    if (deviceItem.Type == enumAudioDeviceType.PlayBack) HasPlaybackDevice = true;
                    else if (deviceItem.Type == enumAudioDeviceType.Record) HasRecordingDevice = true;
                }

                if (HasPlaybackDevice && HasRecordingDevice) break;
            }
        }
    }
}
