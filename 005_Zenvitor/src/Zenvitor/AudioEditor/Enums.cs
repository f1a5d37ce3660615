namespace Zenvitor.AudioEditor
{
    public enum enumEditorState
    {
        Unknown,
        Prepareing,
        Idle,
        Loading,
        Decoding,
        Loaded,
        Editing,
        Editted,
        Exporting,
        Exported,
        Failed
    }

    /// <summary>
    /// Bit rate of an export: low 64, medium 128, best 256 kbit/s.
    /// </summary>
    public enum enumExportQuality
    {
        low,
        medium,
        best
    }

    public enum enumExportRange
    {
        All,
        Selection
    }

    /// <summary>
    /// States of the editor's player.
    /// </summary>
    public enum enumPlayerState
    {
        PlayAllSection,
        PlaySelectedSection,
        Paused,
        Stopped
    }
}
