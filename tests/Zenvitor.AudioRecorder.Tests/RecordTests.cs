/*
 * Recording from the Record page (IndexContent, RecordProcessor, Zenvitor.RecordAudio over
 * the capture stand-in, which delivers silence, a tone or a tone with pauses as ZENVITOR_CAPTURE
 * says), the record popups, the missing-folder path, auto split, the hotkeys and the rules (trial
 * cap, split, skipping silence, deleting small files, file names). This copy is unregistered, so a
 * manual start shows the trial reminder first.
 */
using System;
using System.IO;
using System.Linq;
using System.Text.RegularExpressions;
using System.Threading;
using System.Windows.Forms;
using Xunit;
using Zenvitor.AudioRecorder.Controls;
using Zenvitor.AudioRecorder.Forms;
using Zenvitor.AudioRecorder.Processors;
using Zenvitor.AudioRecorder.Recording;
using Zenvitor.RecordAudio;
using Zenvitor.RecordAudio.Controller;
using Record = Zenvitor.AudioRecorder.Recording.Record;

namespace Zenvitor.AudioRecorder.Tests
{
    /// <summary>
    /// Each test gets a fresh folder under Ui.Root and points the recording settings at it: MP3,
    /// Standard quality, system sound input and a continuous tone capture. Dispose stops any
    /// recording, waits for it to end and puts those settings back. Page tests click the Record
    /// page's buttons or send hotkeys and wait on Rec.Status. Popup tests pick a radio button by
    /// its text. Writer tests drive RecFileWriter directly with PCM made by Feed. Results are
    /// checked on the files left in the folder, using ffprobe through Probe and Media.Seconds for
    /// lengths.
    /// </summary>
    [Collection("app")]
    public class RecordTests : IDisposable
    {
        /// <summary>
        /// Unique to each test instance, so Directory.GetFiles(folder).Single() sees only this
        /// test's recordings.
        /// </summary>
        private readonly string folder;

        public RecordTests()
        {
            Ui.Start();
            Ui.Run(() => AudioRecorderForm.ShowForm());
            folder = Path.Combine(Ui.Root, "rec-" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(folder);
            AppConfig.RecOutputDir = folder;
            AppConfig.RecAudioFormat = "MP3";
            AppConfig.RecAudioQuality = "Standard";
            AppConfig.RecAudioInput = "SystemSound";
            // A test that needs another capture pattern sets this again before it starts
            // recording, as the auto split test does.
            Environment.SetEnvironmentVariable("ZENVITOR_CAPTURE", "tone");
        }

        public void Dispose()
        {
            // Stop comes first and the wait after it, so the settings are reset only once no
            // recording can still be using them.
            RecordProcessor.Stop();
            Ui.WaitFor(() => RecordProcessor.IsRecording ? null : "stopped");
            AppConfig.RecOutputDir = FileDirectoryProcessor.DefaultRecordingOutputDir;
            AppConfig.RecAudioFormat = "MP3";
            AppConfig.RecAudioQuality = "Standard";
            AppConfig.RecAudioInput = "SystemSound";
            // The split settings are reset too, because AutoSplitBySilenceMakesSeveralFiles
            // changes them.
            AppConfig.RecAutoSplitBySilence = false;
            AppConfig.RecAutoSplitSilence = 3;
            Environment.SetEnvironmentVariable("ZENVITOR_CAPTURE", null);
        }

        private static IndexContent Page
        {
            get { return Ui.Field<IndexContent>(AudioRecorderForm.Instance, "contentIndex"); }
        }

        private static string Probe(string file, string entries)
        {
            // The -of default=nw=1 option makes ffprobe print bare key=value lines without section
            // wrappers, so tests can match "format_name=mp3" with Contains.
            return Media.Run("ffprobe", "-v error -show_entries " + entries + " -of default=nw=1 \"" + file + "\"");
        }

        /// <summary>The trial reminder of a manual start: waits for its countdown and evaluates.</summary>
        private static void PassTrialReminder()
        {
            var reminder = Ui.WaitForForm<TrialReminderForm>();
            var evaluate = Ui.Field<RoundButton2>(reminder, "btnEvaluate");
            // Evaluate stays disabled until the countdown ends, so the helper waits for Enabled
            // before clicking it and then waits for the form to close.
            Ui.WaitFor(() => evaluate.Enabled ? evaluate : null);
            Ui.Run(() => Ui.Click(evaluate));
            Ui.WaitClosed<TrialReminderForm>();
        }

        /// <summary>A WAV recording started as Start(Form) starts it after its checks.</summary>
        private static bool StartWav(Record record = null)
        {
            // Both the config and the Record are set to WAV. A Record passed in by the caller
            // keeps its other settings, such as StopDuration, and only its FileFormat is
            // overwritten.
            AppConfig.RecAudioFormat = "WAV";
            record = record ?? new Record();
            record.FileFormat = "WAV";
            return RecordProcessor.Start(record);
        }

        private void WaitStopped()
        {
            // Both the processor flag and the recorder status must show the stop before the test
            // reads the folder.
            Ui.WaitFor(() => !RecordProcessor.IsRecording && Rec.Status != enumRecState.Rec ? "stopped" : null);
        }

        [Fact]
        public void RecordPauseResumeStopLeavesAFileOfThatLength()
        {
            var page = Page;
            // Posted rather than run: the click brings up the trial reminder, which the test
            // thread must answer, so waiting here for the click to return would wait on the
            // reminder.
            Ui.Post(() => Ui.Click(Ui.Field<RoundButton2>(page, "btnRecord")));
            PassTrialReminder();
            Ui.WaitFor(() => Rec.Status == enumRecState.Rec ? "recording" : null);
            Thread.Sleep(2000);
            Ui.Run(() => Ui.Click(Ui.Field<RoundButton2>(page, "btnPause")));
            Ui.WaitFor(() => Rec.Status == enumRecState.Paused ? "paused" : null);
            Assert.Equal(Lang("RecordStatusPaused"), Ui.Run(() => Ui.Field<Label>(page, "lblStatus").Text));
            Thread.Sleep(1500);
            Ui.Run(() => Ui.Click(Ui.Field<RoundButton2>(page, "btnPause")));
            Thread.Sleep(1000);
            // About 2 s were recorded before the pause and 1 s after it. The pattern allows 00:02
            // or 00:03 because the clicks and timer ticks do not land exactly.
            Assert.Matches("^00:0[23]$", Ui.Run(() => Ui.Field<Label>(page, "lblTime").Text));
            // A second click on Record stops the recording.
            Ui.Run(() => Ui.Click(Ui.Field<RoundButton2>(page, "btnRecord")));
            WaitStopped();

            // Named by date and time in the recording folder, in the chosen format.
            string file = Directory.GetFiles(folder).Single();
            // Eight digits, an underscore and six digits give the date and time name; the
            // extension comes from the MP3 format set in the constructor.
            Assert.Matches(@"^\d{8}_\d{6}\.mp3$", Path.GetFileName(file));
            Assert.Contains("format_name=mp3", Probe(file, "format=format_name"));
            // About 3 s of recording with the pause left out, plus some slack. A length near 4.5 s
            // would mean the pause had been recorded.
            Assert.InRange(Media.Seconds(file), 2.6, 3.6);
        }

        [Fact]
        public void InputAndFormatChosenInThePopupsAreUsedByTheNextRecording()
        {
            var page = Page;
            // Format and quality are picked on two separate openings of the same popup.
            Choose<RecFormatForm>(Ui.Field<RoundButton2>(page, "btnRecFormat"), "wav");
            Choose<RecFormatForm>(Ui.Field<RoundButton2>(page, "btnRecFormat"), "Low");
            Choose<RecAudioInputForm>(Ui.Field<RoundButton2>(page, "btnRecInput"), "Microphone");
            // The button label shows the format in upper case, although the radio button reads
            // "wav".
            Assert.Equal(Lang("Format") + ": WAV", Ui.Run(() => Ui.Field<RoundButton2>(page, "btnRecFormat").CustomText));

            // As Start(Form) does after the reminder and the folder check.
            Assert.True(Ui.Run(() => RecordProcessor.Start(new Record() { FileFormat = AppConfig.RecAudioFormat })));
            Thread.Sleep(1200);
            Ui.Run(() => RecordProcessor.Stop());
            WaitStopped();

            // The input chosen in the popup reaches this recording's options.
            Assert.Equal(enumAudioInput.Microphone, Rec.Options.AudioInput);
            string file = Directory.GetFiles(folder).Single();
            Assert.EndsWith(".wav", file);
            string probe = Probe(file, "stream=sample_rate,channels");
            // Low quality gives 22050 Hz mono, where the Standard quality of ScheduleTests gives
            // 44.1 kHz stereo.
            Assert.Contains("sample_rate=22050", probe);
            Assert.Contains("channels=1", probe);
        }

        private static void Choose<TPopup>(Control button, string choice) where TPopup : Form
        {
            // The popup is expected to close on the radio button click, and WaitClosed waits until
            // it has.
            Ui.Run(() => Ui.Click(button));
            var popup = Ui.WaitForForm<TPopup>();
            var radio = Ui.Run(() => All(popup).OfType<RadioButton>().Single(r => r.Text == choice));
            Ui.Run(() => Ui.Click(radio));
            Ui.WaitClosed<TPopup>();
        }

        private static Control[] All(Control parent)
        {
            // Depth-first: each child is followed by all of its descendants, so radio buttons
            // nested in panels are found too.
            return parent.Controls.Cast<Control>().SelectMany(c => new[] { c }.Concat(All(c))).ToArray();
        }

        [Fact]
        public void MissingRecordingFolderGivesTheMessageAndOpensOptionsOnRecord()
        {
            // A subfolder that was never created.
            AppConfig.RecOutputDir = Path.Combine(folder, "missing");
            // Start(Form) shows the trial reminder before the folder check, so the reminder is
            // passed first and the message box comes after it.
            Ui.Post(() => RecordProcessor.Start(AudioRecorderForm.Instance));
            PassTrialReminder();
            var box = Ui.WaitForForm<MessageBoxForm>();
            // The message names the missing path.
            Assert.Contains(AppConfig.RecOutputDir, Ui.Run(() => Ui.Field<Label>(box, "lblMessage").Text));
            Ui.Run(() => box.Close());
            var options = Ui.WaitForForm<OptionsForm>();
            // Closing the message opens Options on the Record tab; the ShowTab value is cast to
            // int to compare it with the tab index.
            Assert.Equal((int)OptionsForm.ShowTab.Record, Ui.Run(() => Ui.Field<TabControl>(options, "tabs").SelectedIndex));
            Ui.Run(() => options.Close());
            Ui.WaitClosed<OptionsForm>();
            // Nothing was recorded after the message.
            Assert.False(RecordProcessor.IsRecording);
        }

        [Fact]
        public void AutoSplitBySilenceMakesSeveralFiles()
        {
            // A capture with pauses and a 1 s silence limit, so each part ends on a stretch of
            // silence.
            Environment.SetEnvironmentVariable("ZENVITOR_CAPTURE", "tone:800,1200");
            AppConfig.RecAutoSplitBySilence = true;
            AppConfig.RecAutoSplitSilence = 1;
            Assert.True(Ui.Run(() => StartWav()));
            Thread.Sleep(4500);
            Ui.Run(() => RecordProcessor.Stop());
            WaitStopped();

            // Ordering by path length puts the first file, which has no suffix, before name_2.wav;
            // ThenBy orders the rest by name.
            string[] files = Directory.GetFiles(folder).OrderBy(f => f.Length).ThenBy(f => f).ToArray();
            // About 4.5 s of capture gives two or three parts, depending on where the stop falls.
            Assert.InRange(files.Length, 2, 3);
            string first = Path.GetFileNameWithoutExtension(files[0]);
            Assert.Equal(first + "_2.wav", Path.GetFileName(files[1]));
            // Each part holds one tone and the silence that ended it.
            Assert.InRange(Media.Seconds(files[0]), 1.6, 2.2);
        }

        [Fact]
        public void HotkeysStartPauseAndStopTheRecording()
        {
            // The default keys, pressed on the test's display; the user32 stand-in delivers WM_HOTKEY.
            Press("ctrl+alt+r");
            // The hotkey start counts as a manual start, so the trial reminder comes up just as it
            // does for the Record button.
            PassTrialReminder();
            Ui.WaitFor(() => Rec.Status == enumRecState.Rec ? "recording" : null);
            Press("ctrl+alt+p");
            Ui.WaitFor(() => Rec.Status == enumRecState.Paused ? "paused" : null);
            // The same key pauses and resumes.
            Press("ctrl+alt+p");
            Ui.WaitFor(() => Rec.Status == enumRecState.Rec ? "recording" : null);
            Press("ctrl+alt+s");
            WaitStopped();
            Assert.Single(Directory.GetFiles(folder));
        }

        private static void Press(string keys)
        {
            // xdotool only sends the keys and nothing waits here, so callers wait on Rec.Status
            // afterwards.
            Media.Run("xdotool", "key " + keys);
        }

        [Fact]
        public void UnregisteredRecordingsStopAtThreeMinutes()
        {
            // The cap applies to an unregistered copy, which this is.
            Assert.False(RegisterMgr.IsRegistered);
            Assert.True(Ui.Run(() => StartWav()));
            // With no stop set, the start adds a stop after 180000 ms, which is three minutes.
            Assert.Equal(enumRecStopType.StopAfter, Rec.Options.StopType);
            Assert.Equal(180000L, Rec.Options.StopForDuration);
            Ui.Run(() => RecordProcessor.Stop());
            WaitStopped();

            // A shorter limit stays, and the recorder ends the recording there by itself.
            long duration = 0;
            enumRecStopType stopType = enumRecStopType.NoStop;
            // The handler only stores the stop type and length, so the asserts can run on the test
            // thread after the wait.
            Rec.onStoppedEventHandler stopped = (type, file, deleted, ms, size) => { stopType = type; duration = ms; };
            Rec.onStopped += stopped;
            try
            {
                // The Record asks for no stop but sets 1500 ms. The shorter limit is kept, and the
                // stop is still reported as StopAfter.
                Assert.True(Ui.Run(() => StartWav(new Record() { StopType = enumRecStopType.NoStop, StopDuration = 1500 })));
                Assert.Equal(1500L, Rec.Options.StopForDuration);
                // This handler runs after the program's own, which already shows the recording stopped.
                Ui.WaitFor(() => duration > 0 ? "stopped" : null);
                WaitStopped();
            }
            finally
            {
                // Removed in finally so that a failed wait does not leave the handler attached to
                // Rec.onStopped for later tests.
                Rec.onStopped -= stopped;
            }
            Assert.Equal(enumRecStopType.StopAfter, stopType);
            Assert.Equal(1500L, duration);
        }

        private static RecFileWriter Writer(string file, RecOptions options)
        {
            options.OutputFile = file;
            // 8000 and 1 match Feed's 8 kHz mono blocks. Open is called here so that tests can
            // write straight away.
            var writer = new RecFileWriter(options, 8000, 1);
            writer.Open();
            return writer;
        }

        /// <summary>Seconds of 16-bit mono PCM at 8 kHz, fed in 100 ms blocks: a tone or silence.</summary>
        private static void Feed(RecFileWriter writer, double seconds, bool tone)
        {
            // 1600 bytes hold 800 samples of 16 bits, which is 100 ms at 8000 Hz.
            var block = new byte[1600];
            // When tone is false the loop never runs and the block stays all zeros, which is
            // digital silence.
            for (int i = 0; tone && i < 800; i++)
            {
                // A 440 Hz sine with amplitude 8000. 800 samples hold exactly 44 cycles (440 × 800
                // / 8000), so repeated blocks join without a jump.
                short s = (short)(Math.Sin(2 * Math.PI * 440 * i / 8000.0) * 8000);
                // Low byte first: little-endian, as WAV PCM stores samples.
                block[2 * i] = (byte)s;
                block[2 * i + 1] = (byte)(s >> 8);
            }
            // The loop writes seconds × 10 blocks; 1.5 s gives 15 blocks, n = 0 to 14.
            for (int n = 0; n < seconds * 10; n++)
            {
                writer.Write(block, block.Length);
            }
        }

        [Fact]
        public void SplitByIntervalNamesEachPartAfterTheFirst()
        {
            // With interval 1, 150 s of feed gives parts of 60, 60 and 30 s, so the interval
            // counts in minutes.
            var writer = Writer(Path.Combine(folder, "show.wav"), new RecOptions() { AudioEnableAutoSplitByInterval = true, AudioAutoSplitInterval = 1 });
            Feed(writer, 150, true);
            writer.Close(false);

            // The first part keeps the given name, and later parts add _2 and _3.
            Assert.Equal(new[] { "show.wav", "show_2.wav", "show_3.wav" }, writer.Files.Select(Path.GetFileName).ToArray());
            Assert.Equal(new[] { 60.0, 60.0, 30.0 }, writer.Files.Select(f => Math.Round(Media.Seconds(f), 1)).ToArray());
            // Duration covers all parts in ms: 150 s gives 150000.
            Assert.Equal(150000, writer.Duration);
        }

        [Fact]
        public void SkipSilenceLeavesSilenceOut()
        {
            var writer = Writer(Path.Combine(folder, "skip.wav"), new RecOptions() { AudioEnableSkipSilence = true });
            Feed(writer, 1, true);
            Feed(writer, 2, false);
            Feed(writer, 1, true);
            writer.Close(false);
            // 1 s of tone, 2 s of silence and 1 s of tone leave 2 s in a single file.
            Assert.Equal(2.0, Math.Round(Media.Seconds(writer.Files.Single()), 1));
        }

        [Fact]
        public void FilesShorterThanTheSetSecondsAreDeleted()
        {
            // Parts under 3 s are deleted, and parts split on 1 s of silence.
            var options = new RecOptions() { AudioEnableDeleteSmallFile = true, AudioDeleteSamllFileSeconds = 3, AudioEnableAutoSplitBySilence = true, AudioAutoSplitSilence = 1 };
            var writer = Writer(Path.Combine(folder, "small.wav"), options);
            Feed(writer, 4, true);
            Feed(writer, 1.5, false);
            Feed(writer, 1, true);
            // The rule is applied to the last part by the time Close returns.
            writer.Close(false);

            // The first part (4 s of tone and 1 s of silence) stays; the last (1 s) is deleted.
            Assert.Equal(2, writer.Files.Count);
            Assert.True(File.Exists(writer.Files[0]));
            // The deleted part's path stays in Files although the file is gone.
            Assert.False(File.Exists(writer.Files[1]));
            Assert.True(writer.LastFileDeleted);
        }

        private static string Lang(string key)
        {
            // The full name is needed because inside this class Lang means this method.
            return Zenvitor.CommUtilities.Lang.Get(key);
        }
    }
}
