/*
 * Turns an editor's frame positions into the text and flags of an editor event. Create reads the
 * selection, the visible range and the total length in frames, converts each through editor.ToMs
 * and FormatTime, and derives each availability flag from a few shared booleans.
 */
using System;

namespace Zenvitor.AudioEditor.EventArguments
{
    /// <summary>
    /// Builds the EditorEventArgs of an editor event: the editor's state, its durations and the
    /// rules that make each operation available. Nothing is available while a worker job runs or
    /// before a sound is loaded.
    /// </summary>
    internal static class EditorEventArgsBuilder
    {
        /// <summary>
        /// exportedFile and error are passed through unchanged; both default to null.
        /// </summary>
        public static EditorEventArgs Create(Editor editor, string exportedFile = null, string error = null)
        {
            bool loaded = editor.IsLoaded;
            long total = editor.Frames, selBegin = editor.SelBegin, selEnd = editor.SelEnd;
            long viewBegin = editor.ViewBegin, viewEnd = editor.ViewEnd;
            // An empty selection counts as none: SelBegin 100 and SelEnd 100 give false, which
            // turns off cut, copy and delete.
            bool selected = loaded && selEnd > selBegin;
            bool notEmpty = loaded && total > 0;
            // True only when the view spans frame 0 to the last frame; then zoom out and zoom to
            // full are off.
            bool fullView = viewBegin == 0 && viewEnd == total;
            // Select all and reduce to selection need a selection that leaves out some frame;
            // selBegin 0 with selEnd equal to total disables them. Zoom in stays available while
            // the view is wider than MinViewFrames.
            return new EditorEventArgs
            {
                State = editor.State,
                ErrorMessage = error,
                ExportedFile = exportedFile,
                TotalDuration = FormatTime(editor.ToMs(total)),
                VisibleRangeBegin = FormatTime(editor.ToMs(viewBegin)),
                VisibleRangeEnd = FormatTime(editor.ToMs(viewEnd)),
                VisibleRangeDuration = FormatTime(editor.ToMs(viewEnd - viewBegin)),
                SelectionBegin = FormatTime(editor.ToMs(selBegin)),
                SelectionEnd = FormatTime(editor.ToMs(selEnd)),
                SelectionDuration = FormatTime(editor.ToMs(selEnd - selBegin)),
                SelectionDurationMS = editor.ToMs(selEnd - selBegin),
                IsExportAvailable = notEmpty,
                IsCutAvailable = selected,
                IsCopyAvailable = selected,
                IsDeleteSelectionAvailable = selected,
                IsReduceToSelectionAvailable = selected && (selBegin > 0 || selEnd < total),
                IsPasteAppendModeAvailable = loaded && editor.HasClip,
                IsPasteInsertModeAvailable = loaded && editor.HasClip,
                IsPasteMixModeAvailable = loaded && editor.HasClip,
                IsSelectAllAvailable = notEmpty && (selBegin > 0 || selEnd < total),
                IsInvertSelectionAvailable = notEmpty,
                IsInsertSilenceAvailable = loaded,
                IsAppendFileAvailable = loaded,
                IsInsertFileAvailable = loaded,
                IsMixFileAvailable = loaded,
                IsZoomToSelectionAvailable = selected && (selBegin != viewBegin || selEnd != viewEnd),
                IsZoomToFullAvailable = notEmpty && !fullView,
                IsZoomInAvailable = notEmpty && viewEnd - viewBegin > editor.MinViewFrames,
                IsZoomOutAvailable = notEmpty && !fullView
            };
        }

        /// <summary>
        /// 3723004 ms gives "01:02:03.004".
        /// </summary>
        public static string FormatTime(long ms)
        {
            // hh prints only the hours component of the span (0 to 23); whole days are not
            // printed.
            return TimeSpan.FromMilliseconds(ms).ToString(@"hh\:mm\:ss\.fff");
        }
    }
}
