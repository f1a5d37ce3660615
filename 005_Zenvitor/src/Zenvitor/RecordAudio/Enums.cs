namespace Zenvitor.RecordAudio
{
    public enum enumErrorCode
    {
        NoneError,
        NotInitialized,
        Busy,
        NoDevice,
        InvalidFormat,
        InvalidOutput,
        DeviceFailed
    }

    public enum enumAudioDeviceType
    {
        Record,
        PlayBack
    }

    /// <summary>
    /// What is recorded: the sound the computer plays, the microphone, or both mixed.
    /// </summary>
    public enum enumAudioInput
    {
        SystemSound,
        Microphone,
        SystemSoundAndMicrophone
    }

    public enum enumAudioQuality
    {
        High,
        Standard,
        Low
    }

    /// <summary>
    /// NoStop records until Stop is called; StopAfter ends the recording by itself once
    /// Options.StopForDuration milliseconds are recorded.
    /// </summary>
    public enum enumRecStopType
    {
        NoStop,
        StopAfter
    }

    public enum enumRecState
    {
        Stopped,
        Rec,
        Paused,
        Error
    }
}
