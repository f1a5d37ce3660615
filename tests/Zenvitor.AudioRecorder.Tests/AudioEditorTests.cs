/*
 * The audio editor (AudioEditorForm over Zenvitor.AudioEditor.Editor), opened from
 * Tools → Audio Editor and driven through its menu codes, its dialogs and drags on the waveform,
 * on WAV files made here with ffmpeg.
 */
using System;
using System.Globalization;
using System.IO;
using System.Reflection;
using System.Windows.Forms;
using Xunit;
using Zenvitor.AudioEditor;
using Zenvitor.AudioRecorder.Controls;
using Zenvitor.AudioRecorder.Data;
using Zenvitor.AudioRecorder.Forms;

namespace Zenvitor.AudioRecorder.Tests
{
    [Collection("app")]
    public class AudioEditorTests : IDisposable
    {
        /// <summary>
        /// A new editor form is opened for each test through the main window's Tools menu and
        /// closed in Dispose.
        /// </summary>
        private readonly AudioEditorForm form;
        private readonly Editor editor;
        /// <summary>
        /// Holds the last availability flags the editor raised. It is volatile so each read by the
        /// test sees the latest write from the handler, whichever thread raised the event.
        /// </summary>
        private volatile EditorEventArgs flags;

        public AudioEditorTests()
        {
            Ui.Start();
            // Post does not wait for the click, which opens the editor form; WaitForForm then
            // picks that form up.
            Ui.Post(() => Ui.Field<ToolStripMenuItem>(AudioRecorderForm.Instance, "tsmiEditor").PerformClick());
            form = Ui.WaitForForm<AudioEditorForm>();
            editor = Ui.Field<Editor>(form, "editor");
            // Subscribed before any load, so every later availability change is captured in flags.
            editor.onOperateAvailableChanged += (s, e) => flags = e;
        }

        public void Dispose()
        {
            Ui.Run(() => form.Close());
            // Waits until the form is gone, so the next test's constructor finds and opens a fresh
            // editor.
            Ui.WaitClosed<AudioEditorForm>();
        }

        /// <summary>A sine tone WAV file of the given length made by ffmpeg.</summary>
        private static string Tone(string name, double seconds, int rate = 44100, int channels = 2)
        {
            string file = Path.Combine(Ui.Root, "editor", name);
            Directory.CreateDirectory(Path.GetDirectoryName(file));
            // InvariantCulture makes fractional seconds print with a dot. The arguments are a 440
            // Hz lavfi sine, -ar for the rate and -ac for the channels, and -y to overwrite. For
            // example, Tone("other.wav", 1.5, 22050, 1) makes a 1.5 s mono file at 22050 Hz.
            Media.Run("ffmpeg", string.Format(CultureInfo.InvariantCulture,
                "-v error -y -f lavfi -i sine=frequency=440:duration={0} -ar {1} -ac {2} \"{3}\"", seconds, rate, channels, file));
            return file;
        }

        private static double Seconds(Control label)
        {
            // Parses time labels such as "00:00:04.000" into 4.0 seconds.
            return TimeSpan.Parse(Ui.Run(() => label.Text), CultureInfo.InvariantCulture).TotalSeconds;
        }

        /// <summary>Asserts a time label within a few ms, as drags and resampling round to frames.</summary>
        private void Near(double expected, string label)
        {
            // The tolerance is 11 ms either way, so Near(2.0, ...) accepts 1.989 s to 2.011 s.
            Assert.InRange(Seconds(Label(label)), expected - 0.011, expected + 0.011);
        }

        private Control Label(string name)
        {
            // Returns any control field by name; it is used for buttons and the waveform box as
            // well as labels.
            return Ui.Field<Control>(form, name);
        }

        /// <summary>Loads the file as File › Load does after the browse, through the loading dialog.</summary>
        private void Load(string file)
        {
            Ui.Post(() =>
            {
                form.FileObj = new FileRelatedObject(file);
                // Sets FileObj, then calls the private LoadFile by reflection, which skips the
                // browse dialog.
                typeof(AudioEditorForm).GetMethod("LoadFile", BindingFlags.Instance | BindingFlags.NonPublic).Invoke(form, null);
            });
            // WaitFor keeps polling while the lambda returns null, so this ends once loading has
            // either succeeded or failed.
            Ui.WaitFor(() => editor.State == enumEditorState.Loaded || editor.State == enumEditorState.Failed ? "done" : null);
            // Also waits for the loading dialog to close, so later calls don't act while it is
            // still open.
            Ui.WaitClosed<AudioLoadingForm>();
        }

        private void Menu(EditorMenuCode code)
        {
            // Sends the code through the same handler the editor's menu items use.
            Ui.Run(() => form.OnMenuItemClicked(code));
        }

        /// <summary>Drags with the left button across the waveform between two fractions of its width.</summary>
        private void Drag(double from, double to)
        {
            var wave = Ui.Field<PictureBox>(form, "picWave");
            Ui.Run(() =>
            {
                // Uses width minus one so that fraction 1 lands on the last pixel. For example, a
                // width of 801 gives 800, and Drag(0.5, 1) presses at 400, moves to 600 and
                // releases at 800.
                int last = wave.ClientSize.Width - 1;
                Mouse(wave, "OnMouseDown", (int)(last * from));
                Mouse(wave, "OnMouseMove", (int)(last * (from + to) / 2));
                Mouse(wave, "OnMouseUp", (int)(last * to));
            });
        }

        private static void Mouse(Control control, string method, int x)
        {
            // Calls the protected OnMouseDown, OnMouseMove or OnMouseUp by reflection, with a
            // single left-button event at x and y 10.
            typeof(Control).GetMethod(method, BindingFlags.Instance | BindingFlags.NonPublic)
                .Invoke(control, new object[] { new MouseEventArgs(MouseButtons.Left, 1, x, 10, 0) });
        }

        private void WaitEdited()
        {
            // An edit is finished when the state becomes Editted or Failed.
            Ui.WaitFor(() => editor.State == enumEditorState.Editted || editor.State == enumEditorState.Failed ? "done" : null);
        }

        [Fact]
        public void LoadShowsTheSoundAndANonAudioFileGivesTheEditorsError()
        {
            Load(Tone("four.wav", 4));
            Assert.Equal(enumEditorState.Loaded, editor.State);
            Assert.Equal("00:00:04.000", Ui.Run(() => Label("lblTotalDuration").Text));
            Assert.Equal("00:00:04.000", Ui.Run(() => Label("lblRangeEnd").Text));
            // A loaded sound must show a drawn waveform image.
            Assert.True(Ui.Run(() => Label("picWave").Visible && ((PictureBox)Label("picWave")).Image != null));
            Assert.True(Ui.Run(() => Label("btnExport").Enabled));

            string text = Path.Combine(Ui.Root, "editor", "text.mp3");
            File.WriteAllText(text, "not a sound");
            // A second load of a text file named .mp3, after a good load, must fail.
            Load(text);
            Assert.Equal(enumEditorState.Failed, editor.State);
            Assert.StartsWith("Not an audio file", Ui.Run(() => Label("lblStatus").Text));
            Assert.True(Ui.Run(() => Label("btnLoadFile").Enabled));
            // The sound loaded before stays.
            Assert.Equal("00:00:04.000", Ui.Run(() => Label("lblTotalDuration").Text));
        }

        [Fact]
        public void CutPasteDeleteAndReduceEditTheSound()
        {
            Load(Tone("edit.wav", 4));
            // Dragging from half to full width selects the last 2 s of the 4 s tone.
            Drag(0.5, 1);
            Near(2.0, "lblSelectionDuration");

            // Cutting 2 s from 4 s leaves 2 s, with an empty selection.
            Menu(EditorMenuCode.EDIT_CUT);
            Near(2.0, "lblTotalDuration");
            Near(0, "lblSelectionDuration");

            // Each paste adds the 2 s clip: 2 s becomes 4 s by append, then 6 s by insert.
            Menu(EditorMenuCode.EDIT_PASTE_APPEND);
            Near(4.0, "lblTotalDuration");
            Menu(EditorMenuCode.EDIT_PASTE_INSERT);
            Near(6.0, "lblTotalDuration");

            // The first half of 6 s is 3 s; deleting it leaves 3 s.
            Drag(0, 0.5);
            Menu(EditorMenuCode.EDIT_DELETE_SELECT);
            Near(3.0, "lblTotalDuration");

            // The first third of 3 s is 0 s to 1 s; inverting gives 1 s to 3 s, and reducing to it
            // leaves 2 s.
            Drag(0, 1.0 / 3);
            Menu(EditorMenuCode.EDIT_INVERT_SELECT);
            Near(1.0, "lblSelectionBegin");
            Near(3, "lblSelectionEnd");
            Menu(EditorMenuCode.EDIT_REDUCE_TO_SELECT);
            Near(2.0, "lblTotalDuration");

            // Inverting twice: first to an empty selection, then to the whole sound.
            Menu(EditorMenuCode.EDIT_INVERT_SELECT);
            Near(0, "lblSelectionDuration");
            Menu(EditorMenuCode.EDIT_INVERT_SELECT);
            Assert.Equal(Seconds(Label("lblTotalDuration")), Seconds(Label("lblSelectionDuration")));
        }

        [Fact]
        public void InsertSilenceAndOtherFilesLengthenOrMixTheSound()
        {
            Load(Tone("base.wav", 3));
            Ui.Post(() => form.OnMenuItemClicked(EditorMenuCode.TOOL_INSERT_SILENCE));
            var silence = Ui.WaitForForm<AudioSilenceForm>();
            Ui.Run(() =>
            {
                // With 2000 here, the 3 s tone grows to 5 s and the new 2 s stay selected.
                Ui.Field<NumericUpDown>(silence, "nudLength").Value = 2000;
                Ui.Click(Ui.Field<Control>(silence, "btnOK"));
            });
            WaitEdited();
            Near(5, "lblTotalDuration");
            Near(2, "lblSelectionDuration");

            // Another rate and mono: decoded to the sound's own format.
            string other = Tone("other.wav", 1.5, 22050, 1);
            // 5 s plus the 1.5 s file gives 6.5 s.
            Ui.Run(() => editor.AppendFile(other));
            WaitEdited();
            Near(6.5, "lblTotalDuration");

            // A zero-width drag at the left edge puts the insert point at the start, so the insert
            // gives 6.5 + 1.5 = 8 s.
            Drag(0, 0);
            Ui.Run(() => editor.InsertFile(other));
            WaitEdited();
            Near(8, "lblTotalDuration");

            // Mixing at the insert point adds to the sound and lengthens it only past its end.
            Drag(0, 0);
            Ui.Run(() => editor.MixFile(other));
            WaitEdited();
            // The 1.5 s mix at the start lies inside the 8 s sound, so the length stays 8 s and
            // the mixed part is selected.
            Near(8, "lblTotalDuration");
            Near(1.5, "lblSelectionDuration");
            // At the end, the mix starts at 8 s and runs on to 9.5 s.
            Drag(1, 1);
            Ui.Run(() => editor.MixFile(other));
            WaitEdited();
            Near(9.5, "lblTotalDuration");

            // A missing file fails the edit and leaves the length at 9.5 s.
            Ui.Run(() => editor.MixFile(Path.Combine(Ui.Root, "editor", "missing.wav")));
            WaitEdited();
            Assert.Equal(enumEditorState.Failed, editor.State);
            Near(9.5, "lblTotalDuration");
        }

        [Fact]
        public void ZoomCommandsChangeTheVisibleRange()
        {
            Load(Tone("zoom.wav", 8));
            // The first zoom halves 8 s into the middle 4 s, 2 s to 6 s. The button halves it
            // again to 2 s, and zooming out doubles it back to 4 s.
            Menu(EditorMenuCode.ZOOM_IN);
            Near(2, "lblRangeBegin");
            Near(6, "lblRangeEnd");
            Ui.Run(() => Ui.Click(Label("btnZoomIn")));
            Near(2, "lblRangeDuration");
            Menu(EditorMenuCode.ZOOM_OUT);
            Near(4, "lblRangeDuration");

            // Drag fractions are of the visible width, so this selects the first half of the
            // current view.
            Drag(0, 0.5);
            Menu(EditorMenuCode.ZOOM_TO_SELECT);
            Assert.Equal(Seconds(Label("lblSelectionBegin")), Seconds(Label("lblRangeBegin")));
            Assert.Equal(Seconds(Label("lblSelectionEnd")), Seconds(Label("lblRangeEnd")));

            Menu(EditorMenuCode.ZOOM_TO_FULL_WAVE);
            Near(8, "lblRangeDuration");

            // Zooming in stops at a tenth of a second.
            for (int i = 0; i < 10; i++)
            {
                Menu(EditorMenuCode.ZOOM_IN);
            }
            Near(0.1, "lblRangeDuration");
            Assert.False(flags.IsZoomInAvailable);
        }

        [Fact]
        public void ExportShowsTheTrialReminderThenWritesTheEditedSound()
        {
            Load(Tone("export.wav", 4));
            Drag(0.5, 1);
            Menu(EditorMenuCode.EDIT_CUT);

            // Posted because Save As opens a reminder dialog whose Evaluate button is enabled only
            // after some time.
            Ui.Post(() => form.OnMenuItemClicked(EditorMenuCode.FILE_SAVE_AS));
            var trial = Ui.WaitForForm<TrialReminderForm>();
            var evaluate = Ui.Field<Control>(trial, "btnEvaluate");
            Ui.WaitFor(() => evaluate.Enabled ? "enabled" : null);
            Ui.Run(() => Ui.Click(evaluate));
            var export = Ui.WaitForForm<AudioExportForm>();
            Ui.Run(() =>
            {
                // Picks WAV by its index in Editor.ExportFormats. With the file-name question off,
                // the file goes to EditorOutputDir under the loaded file's name.
                Ui.Field<RoundDropDownList>(export, "cboFormats").ComboBox.SelectedIndex = Array.IndexOf(Editor.ExportFormats, "WAV");
                Ui.Field<CustomCheckBox>(export, "chkAskFileName").IsChecked = false;
                Ui.Click(Ui.Field<Control>(export, "btnOK"));
            });
            string exported = Path.Combine(AppConfig.EditorOutputDir, "export.wav");
            // Export is done when the form's file path switches to the exported file and the
            // editor is idle again.
            Ui.WaitFor(() => form.FileObj.FullPath == exported && editor.State == enumEditorState.Idle ? "done" : null);
            // After the cut, the exported sound is 2 s long.
            Assert.InRange(Media.Seconds(exported), 1.99, 2.01);

            // The selection alone, in another format, as the form asks with the selection range.
            Drag(0, 0.5);
            string mp3 = Path.Combine(Ui.Root, "editor", "selection.mp3");
            // The first half of the 2 s sound is 1 s; the upper bound allows for the padding MP3
            // encoding adds.
            Ui.Run(() => editor.Export("MP3", enumExportQuality.low, enumExportRange.Selection, mp3));
            Ui.WaitFor(() => editor.State == enumEditorState.Idle ? "done" : null);
            Assert.InRange(Media.Seconds(mp3), 0.95, 1.1);
        }

        [Fact]
        public void AvailabilityFollowsTheSoundTheSelectionTheClipAndTheView()
        {
            Load(Tone("flags.wav", 2));
            EditorEventArgs e = flags;
            // A fresh load has no selection and shows the whole sound, so only the whole-sound
            // commands and zoom in are on.
            Assert.True(e.IsExportAvailable && e.IsSelectAllAvailable && e.IsInsertSilenceAvailable && e.IsMixFileAvailable && e.IsZoomInAvailable);
            Assert.False(e.IsCutAvailable || e.IsCopyAvailable || e.IsDeleteSelectionAvailable || e.IsReduceToSelectionAvailable);
            Assert.False(e.IsPasteAppendModeAvailable || e.IsZoomOutAvailable || e.IsZoomToFullAvailable || e.IsZoomToSelectionAvailable);

            Menu(EditorMenuCode.EDIT_SELECT_ALL);
            e = flags;
            Assert.True(e.IsCutAvailable && e.IsCopyAvailable && e.IsDeleteSelectionAvailable);
            // Everything is selected and in view: nothing to reduce to, select or zoom to.
            Assert.False(e.IsReduceToSelectionAvailable || e.IsSelectAllAvailable || e.IsZoomToSelectionAvailable);

            // Copying fills the clip, which enables pasting by insert or mix.
            Menu(EditorMenuCode.EDIT_COPY);
            Assert.True(flags.IsPasteInsertModeAvailable && flags.IsPasteMixModeAvailable);
            Drag(0.25, 0.5);
            Assert.True(flags.IsReduceToSelectionAvailable && flags.IsZoomToSelectionAvailable);
            // Once the view equals the selection, zooming to it is off, while zoom out and zoom to
            // full come on.
            Menu(EditorMenuCode.ZOOM_TO_SELECT);
            Assert.False(flags.IsZoomToSelectionAvailable);
            Assert.True(flags.IsZoomOutAvailable && flags.IsZoomToFullAvailable);

            // While a file is decoded nothing is available; afterwards the menus come back.
            Ui.Run(() => editor.AppendFile(Tone("more.wav", 1)));
            // Checked right after AppendFile returns, while the file is still being decoded.
            Assert.False(flags.IsExportAvailable || flags.IsCutAvailable || flags.IsInsertSilenceAvailable);
            WaitEdited();
            Ui.WaitFor(() => flags.IsExportAvailable ? "back" : null);

            Menu(EditorMenuCode.EDIT_SELECT_ALL);
            Menu(EditorMenuCode.EDIT_DELETE_SELECT);
            // With everything deleted the sound is empty. Paste append stays on because the clip
            // still holds the copy.
            Assert.False(flags.IsExportAvailable || flags.IsSelectAllAvailable || flags.IsZoomInAvailable);
            Assert.True(flags.IsPasteAppendModeAvailable && flags.IsInsertSilenceAvailable);
        }

        [Fact]
        public void PlayingTheSelectionMovesThePositionThenStops()
        {
            Load(Tone("play.wav", 6));
            Drag(0.5, 1);
            var play = Label("btnPlaySelection");
            Assert.True(Ui.Run(() => play.Enabled));
            Ui.Run(() => Ui.Click(play));
            Assert.True(Ui.Run(() => Label("btnStop").Enabled));
            // The position counts on from the begin of the selection.
            Ui.WaitFor(() => Label("lblPlayerPosition").Text.StartsWith("00:00:04") ? "moved" : null);
            Ui.WaitFor(() => Label("btnStop").Enabled ? null : "stopped", 10000);
            Assert.True(Ui.Run(() => play.Enabled));
        }
    }
}
