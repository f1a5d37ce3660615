using System;

namespace Zenvitor.AudioEditor.EventArguments
{
    /// <summary>
    /// Builds the EditorEventArgs of an editor event. With no selection and the whole file in view,
    /// only exporting needs a loaded file; the editing operations are not offered yet.
    /// </summary>
    internal static class EditorEventArgsBuilder
    {
        public static EditorEventArgs Create(enumEditorState state, long totalMs, bool loaded, string exportedFile = null, string error = null)
        {
            string zero = FormatTime(0), total = FormatTime(totalMs);
            return new EditorEventArgs
            {
                State = state,
                ErrorMessage = error,
                ExportedFile = exportedFile,
                TotalDuration = total,
                VisibleRangeBegin = zero,
                VisibleRangeEnd = total,
                VisibleRangeDuration = total,
                SelectionBegin = zero,
                SelectionEnd = zero,
                SelectionDuration = zero,
                IsExportAvailable = loaded
            };
        }

        /// <summary>
        /// 3723004 ms gives "01:02:03.004".
        /// </summary>
        public static string FormatTime(long ms)
        {
            return TimeSpan.FromMilliseconds(ms).ToString(@"hh\:mm\:ss\.fff");
        }
    }
}
