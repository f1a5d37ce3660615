/*
 * Stand-in for the enums, encoder settings and event argument types of MultiMedia Soft's
 * "Audio Sound Recorder for .NET" (namespace AudioSoundRecorder), only the members that
 * 003_ZenvitorCDRipper uses. Preset and FLAC values are the ffmpeg settings they stand for.
 */
using System;

namespace AudioSoundRecorder
{
    public enum enumErrorCodes
    {
        NO_ERROR_Recording = 0,
        ERR_INVALID_PARAMETER = -1,
        ERR_CD_NOT_READY = -2,
        ERR_RIPPING_IN_PROGRESS = -3
    }

    public enum enumCdActions
    {
        Eject,
        Load
    }

    /// <summary>Numbered like the part's own enumCdStatus (Open 0, Closed 1, Ready 2).</summary>
    public enum enumCdStatus
    {
        Open = 0,
        Closed = 1,
        ReadyToRocknRoll = 2
    }

    public enum enumEncodingFormats
    {
        PCM,
        MP3,
        OGG,
        WMA,
        AAC,
        FLAC
    }

    public enum enumMp3EncodeModes
    {
        VBR
    }

    /// <summary>Value = LAME VBR level (-q:a).</summary>
    public enum enumMp3EncodePresets
    {
        Q_160_to_210_VbrVeryHighQ = 2,
        Q_120_to_150_VbrMediumQ = 5,
        Q_115_to_135_VbrLowQ = 6
    }

    public enum enumOggEncodeModes
    {
        VBR
    }

    public enum enumAacEncodeModes
    {
        VBR
    }

    /// <summary>Value = FLAC compression level.</summary>
    public enum enumFLACEncodeModes
    {
        Entropy_High = 8,
        Entropy_Medium = 5,
        Entropy_Low = 0
    }

    public enum enumCddbAlbumInfo
    {
        AlbumTitle,
        ArtistName,
        Genre,
        Year
    }

    public class EncodeMp3Settings
    {
        public enumMp3EncodeModes EncodeMode { get; set; }
        public enumMp3EncodePresets Preset { get; set; } = enumMp3EncodePresets.Q_120_to_150_VbrMediumQ;
    }

    /// <summary>Quality: Vorbis quality 0-10.</summary>
    public class EncodeOggSettings
    {
        public enumOggEncodeModes EncodeMode { get; set; }
        public int Quality { get; set; } = 5;
    }

    /// <summary>Quality: 100 = 128 kbit/s, in proportion.</summary>
    public class EncodeAacSettings
    {
        public enumAacEncodeModes EncodeMode { get; set; }
        public int Quality { get; set; } = 100;
    }

    public class EncodeFlacSettings
    {
        public enumFLACEncodeModes EncodeMode { get; set; } = enumFLACEncodeModes.Entropy_Medium;
    }

    public class EncodeFormatsSettings
    {
        public enumEncodingFormats ForCdRipping { get; set; } = enumEncodingFormats.PCM;
        public EncodeMp3Settings MP3 { get; } = new EncodeMp3Settings();
        public EncodeOggSettings OGG { get; } = new EncodeOggSettings();
        public EncodeAacSettings AAC { get; } = new EncodeAacSettings();
        public EncodeFlacSettings FLAC { get; } = new EncodeFlacSettings();
    }

    public class CddbServersListAvailableEventArgs : EventArgs
    {
        public int nServersCount;
    }

    public class CddbInfoEventArgs : EventArgs
    {
        public int nCdDriveIndex;
        public bool bSuccess;
    }

    public class CdPlayerStatusChangedEventArgs : EventArgs
    {
        public enumCdStatus nStatus;
    }

    public class CdPlayerEventArgs : EventArgs
    {
    }

    public class CdRippingPercEventArgs : EventArgs
    {
        public int nCdTrackIndex;
        public int nCdRippingPercentage;
    }

    public class CdRippingAutomationTotalPercEventArgs : EventArgs
    {
        public int nPercentage;
    }

    public class CdRippingAutomationStoppedEventArgs : EventArgs
    {
    }
}
