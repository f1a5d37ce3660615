namespace Zenvitor.AudioRecorder.AudioText
{
    /// <summary>
    /// Speaks a text into an audio file.
    /// </summary>
    public interface ITextToAudioConverter
    {
        /// <summary>
        /// Blocks until the file is written and returns its path; null when the conversion failed
        /// or was stopped. vipCheck is false when the account lacked the paid time it needs.
        /// </summary>
        string StartConvert(out bool vipCheck);

        void StopConvert();
    }
}
