using System;
using Zenvitor.RecordAudio.Controller;

namespace Zenvitor.RecordAudio
{
    /// <summary>
    /// The devices, inputs, qualities and formats the recorder offers. AudioDevices is filled by
    /// Rec.Init and emptied by Rec.Release.
    /// </summary>
    public static class RecAudio
    {
        public class AudioDevice
        {
            public AudioDevice(string name, enumAudioDeviceType type, bool isDefault)
            {
                Name = name;
                Type = type;
                IsDefault = isDefault;
            }

            public string Name { get; private set; }

            public enumAudioDeviceType Type { get; private set; }

            public bool IsDefault { get; private set; }

            public override string ToString()
            {
                return Name;
            }
        }

        public static class DefaultOptions
        {
            public static enumAudioInput Input
            {
                get { return enumAudioInput.SystemSound; }
            }

            public static enumAudioQuality Quality
            {
                get { return enumAudioQuality.Standard; }
            }
        }

        /// <summary>
        /// Null until Rec.Init scanned the devices.
        /// </summary>
        public static AudioDevice[] AudioDevices { get; internal set; }

        public static string[] AudioInputs
        {
            get { return Enum.GetNames(typeof(enumAudioInput)); }
        }

        public static string[] AudioQualitys
        {
            get { return Enum.GetNames(typeof(enumAudioQuality)); }
        }

        /// <summary>
        /// File formats a recording can be saved in (lower case, as file extensions).
        /// </summary>
        public static string[] OutputFormats
        {
            get { return new string[] { "mp3", "wav", "wma", "m4a", "aac", "flac", "ogg" }; }
        }

        /// <summary>
        /// Releases the capture device: a running recording is stopped and kept.
        /// </summary>
        public static void StopDevice()
        {
            if (Rec.Status == enumRecState.Rec || Rec.Status == enumRecState.Paused)
            {
                Rec.Stop(false);
            }
        }
    }
}
