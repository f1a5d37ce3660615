namespace Zenvitor.AudioEditor
{
    /// <summary>
    /// A picture of the editor taken when it raised an event: its state, the durations shown
    /// (as "00:00:00.000" texts) and which operations are available.
    /// </summary>
    public class EditorEventArgs : System.EventArgs
    {
        public enumEditorState State { get; internal set; }
        public string ErrorMessage { get; internal set; }
        public string ExportedFile { get; internal set; }

        public string TotalDuration { get; internal set; }
        public string VisibleRangeBegin { get; internal set; }
        public string VisibleRangeEnd { get; internal set; }
        public string VisibleRangeDuration { get; internal set; }
        public string SelectionBegin { get; internal set; }
        public string SelectionEnd { get; internal set; }
        public string SelectionDuration { get; internal set; }
        public long SelectionDurationMS { get; internal set; }

        public bool IsCutAvailable { get; internal set; }
        public bool IsCopyAvailable { get; internal set; }
        public bool IsPasteAppendModeAvailable { get; internal set; }
        public bool IsPasteInsertModeAvailable { get; internal set; }
        public bool IsPasteMixModeAvailable { get; internal set; }
        public bool IsDeleteSelectionAvailable { get; internal set; }
        public bool IsReduceToSelectionAvailable { get; internal set; }
        public bool IsSelectAllAvailable { get; internal set; }
        public bool IsInvertSelectionAvailable { get; internal set; }
        public bool IsInsertSilenceAvailable { get; internal set; }
        public bool IsAppendFileAvailable { get; internal set; }
        public bool IsInsertFileAvailable { get; internal set; }
        public bool IsMixFileAvailable { get; internal set; }
        public bool IsZoomToSelectionAvailable { get; internal set; }
        public bool IsZoomToFullAvailable { get; internal set; }
        public bool IsZoomInAvailable { get; internal set; }
        public bool IsZoomOutAvailable { get; internal set; }
        public bool IsExportAvailable { get; internal set; }
    }
}
