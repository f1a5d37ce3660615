namespace Zenvitor.RecordAudio
{
    /// <summary>
    /// Options of the next recording, read by Rec.Start.
    /// </summary>
    public class RecOptions
    {
        public bool PlaySoundTip { get; set; }

        public RecAudio.AudioDevice AudioSystemDevice { get; set; }
        public RecAudio.AudioDevice AudioMicrophoneDevice { get; set; }

        public enumAudioQuality AudioQuality { get; set; } = RecAudio.DefaultOptions.Quality;
        public enumAudioInput AudioInput { get; set; } = RecAudio.DefaultOptions.Input;

        /// <summary>
        /// One of RecAudio.OutputFormats, in any case, e.g. "MP3".
        /// </summary>
        public string AudioFormat { get; set; } = "MP3";

        public enumRecStopType StopType { get; set; } = enumRecStopType.NoStop;
        /// <summary>
        /// Milliseconds after which a StopAfter recording ends.
        /// </summary>
        public long StopForDuration { get; set; } = long.MaxValue;

        public bool AudioEnableSkipSilence { get; set; }

        public bool AudioEnableAutoSplitByInterval { get; set; }
        public int AudioAutoSplitInterval { get; set; }

        public bool AudioEnableAutoSplitBySilence { get; set; }
        public int AudioAutoSplitSilence { get; set; }

        /// <summary>
        /// A recording shorter than AudioDeleteSamllFileSeconds is deleted when it stops.
        /// </summary>
        public bool AudioEnableDeleteSmallFile { get; set; }
        public int AudioDeleteSamllFileSeconds { get; set; }

        public string OutputFile { get; set; }

        /// <summary>
        /// The options as they were when a recording started.
        /// </summary>
        internal RecOptions Copy()
        {
            return (RecOptions)MemberwiseClone();
        }
    }
}
