/*
 * The Audio Converter dialog (ConvertorForm) and the To iTunes dialog (iTunesForm), opened
 * from the Tools menu, converting through part 007's Converter with ffmpeg; To iTunes adds the
 * converted files to the iTunes COM stand-in's library (stubs/iTunes).
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using Xunit;
using Zenvitor.AudioRecorder.Controls;
using Zenvitor.AudioRecorder.Forms;
using Zenvitor.CommUtilities;

namespace Zenvitor.AudioRecorder.Tests
{
    [Collection("app")]
    public class ConverterFormTests : IDisposable
    {
        private readonly string dir;
        /// <summary>
        /// The output folder sits inside the test folder, so the single delete in Dispose removes
        /// both.
        /// </summary>
        private readonly string output;

        public ConverterFormTests()
        {
            Ui.Start();
            Ui.Run(() => AudioRecorderForm.ShowForm());
            dir = Path.Combine(Ui.Root, "convert-" + Guid.NewGuid().ToString("N"));
            output = Path.Combine(dir, "out");
            Directory.CreateDirectory(dir);
            // Every conversion in these tests writes into this output folder.
            Ui.Run(() => AppConfig.ConvertOutputDir = output);
        }

        public void Dispose()
        {
            try
            {
                Directory.Delete(dir, true);
            }
            catch
            {
            }
        }

        /// <summary>A sine tone of the length made by ffmpeg, e.g. "a.wav".</summary>
        private string Tone(string name, int seconds, int rate = 44100)
        {
            string file = Path.Combine(dir, name);
            // The rate sets the sample rate of the sine, and ffmpeg picks the container from the
            // extension; for example, "b.ogg" gives an Ogg file.
            Media.Run("ffmpeg", "-v error -f lavfi -i sine=frequency=440:sample_rate=" + rate + ":duration=" + seconds + " -y \"" + file + "\"");
            return file;
        }

        private static ConvertorForm OpenConverter()
        {
            Ui.Post(() => Ui.Field<ToolStripMenuItem>(AudioRecorderForm.Instance, "tsmiConverter").PerformClick());
            return Ui.WaitForForm<ConvertorForm>();
        }

        private static void AddFiles(ConvertorForm form, params string[] files)
        {
            Ui.Run(() => form.AddFiles(files));
            // Waits until the list shows as many rows as files were passed.
            Ui.WaitFor(() => Ui.Field<ListView>(form, "lvFiles").Items.Count == files.Length ? "added" : null);
        }

        /// <summary>Chooses the format, clicks Convert and waits until the converter is done.</summary>
        private static string Convert(ConvertorForm form, string format, int timeoutMs = 60000)
        {
            Ui.Run(() =>
            {
                var formats = Ui.Field<ComboBox>(form, "cboFormat");
                // Picks the format by its text in the list.
                formats.SelectedIndex = formats.Items.IndexOf(format);
                Ui.Click(Ui.Field<RoundButton2>(form, "btnConvert"));
            });
            // Returns the status text once Cancel is disabled, waiting up to timeoutMs.
            return Ui.WaitFor(() => Ui.Field<RoundButton2>(form, "btnCancel").Enabled ? null : Ui.Field<Label>(form, "lblStatus").Text, timeoutMs);
        }

        private static string[] Column(ConvertorForm form, int column)
        {
            return Ui.Run(() => Ui.Field<ListView>(form, "lvFiles").Items.Cast<ListViewItem>().Select(i => i.SubItems[column].Text).ToArray());
        }

        private static void Close(Form form)
        {
            Ui.Run(() => form.Close());
            Ui.WaitFor(() => form.Visible ? null : "closed");
        }

        [Fact]
        public void TwoFilesConvertToMp3AndToFlac()
        {
            string a = Tone("a.wav", 3), b = Tone("b.ogg", 5);
            var form = OpenConverter();
            try
            {
                AddFiles(form, a, b);
                // Column 2 shows each duration as minutes and seconds, so 3 s shows as "00:03".
                Assert.Equal(new[] { "00:03", "00:05" }, Column(form, 2));
                Assert.All(Column(form, 1), size => Assert.NotEqual("", size));

                Assert.Equal(Lang.Get("ConvertCompleted"), Convert(form, "MP3"));
                Assert.Equal(new[] { "100%", "100%" }, Column(form, 3));
                // Allows half a second either way for encoder padding and rounding.
                Assert.InRange(Media.Seconds(Path.Combine(output, "a.mp3")), 2.5, 3.5);
                Assert.InRange(Media.Seconds(Path.Combine(output, "b.mp3")), 4.5, 5.5);

                // The same list is converted again, now to FLAC.
                Assert.Equal(Lang.Get("ConvertCompleted"), Convert(form, "FLAC"));
                Assert.InRange(Media.Seconds(Path.Combine(output, "a.flac")), 2.5, 3.5);
                Assert.InRange(Media.Seconds(Path.Combine(output, "b.flac")), 4.5, 5.5);
            }
            finally
            {
                Close(form);
            }
        }

        [Fact]
        public void CancelStopsAConversion()
        {
            // Half an hour of 8 kHz audio takes ffmpeg many seconds to resample and encode.
            string longFile = Tone("long.wav", 1800, 8000);
            var form = OpenConverter();
            try
            {
                AddFiles(form, longFile);
                Ui.Run(() => Ui.Click(Ui.Field<RoundButton2>(form, "btnConvert")));
                // A progress above 0% shows ffmpeg is running before Cancel is clicked.
                Ui.WaitFor(() => Column(form, 3)[0].EndsWith("%") && Column(form, 3)[0] != "0%" ? "converting" : null, 30000);
                var watch = Stopwatch.StartNew();
                Ui.Run(() => Ui.Click(Ui.Field<RoundButton2>(form, "btnCancel")));

                // The status is read right after the click, with no wait.
                Assert.Equal(Lang.Get("ConvertStopped"), Ui.Run(() => Ui.Field<Label>(form, "lblStatus").Text));
                Assert.Equal(Lang.Get("Stopped"), Column(form, 3)[0]);
                Assert.True(Ui.Run(() => Ui.Field<RoundButton2>(form, "btnConvert").Enabled));
                // The killed ffmpeg writes no more.
                string mp3 = Path.Combine(output, "long.mp3");
                // The file size is sampled twice, a second apart, and must not change; it counts
                // as 0 while no file exists.
                System.Threading.Thread.Sleep(1000);
                long size = File.Exists(mp3) ? new FileInfo(mp3).Length : 0;
                System.Threading.Thread.Sleep(1000);
                Assert.Equal(size, File.Exists(mp3) ? new FileInfo(mp3).Length : 0);
                Assert.True(watch.Elapsed.TotalSeconds < 10);
            }
            finally
            {
                Close(form);
            }
        }

        [Fact]
        public void AFileThatIsNotAudioGivesTheConvertersError()
        {
            // A text file with an audio extension, listed before a real tone.
            string text = Path.Combine(dir, "notes.mp3");
            File.WriteAllText(text, "These are notes, not audio.");
            string tone = Tone("tone.wav", 2);
            var form = OpenConverter();
            try
            {
                AddFiles(form, text, tone);

                string status = Convert(form, "MP3");
                // The status is the failure message, a newline, then the failing file's path; the
                // tone after it still converts.
                Assert.Equal(Lang.Get("ConvertFailed") + "\n" + text, status);
                Assert.Equal(new[] { Lang.Get("Failed"), "100%" }, Column(form, 3));
                Assert.True(File.Exists(Path.Combine(output, "tone.mp3")));
            }
            finally
            {
                Close(form);
            }
        }

        [Fact]
        public void ToiTunesConvertsAndAddsTheFilesToTheLibrary()
        {
            string a = Tone("first.wav", 2), b = Tone("second.flac", 3);
            // Each line of this library list file under the roaming application data folder names
            // one added file.
            string library = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "iTunes", "iTunes Library.txt");
            Ui.Post(() => Ui.Field<ToolStripMenuItem>(AudioRecorderForm.Instance, "tsmiItunes").PerformClick());
            var form = Ui.WaitForForm<iTunesForm>();
            try
            {
                // The version comes from the COM stand-in; then the list takes files.
                Ui.WaitFor(() => Ui.Field<Label>(form, "lblVersion").Text.EndsWith(": NA") ? null : "available");
                // Picks the private AddFile overload that takes a single string.
                var addFile = typeof(iTunesForm).GetMethod("AddFile", BindingFlags.Instance | BindingFlags.NonPublic, null, new[] { typeof(string) }, null);
                Ui.Run(() => addFile.Invoke(form, new object[] { a }));
                Ui.Run(() => addFile.Invoke(form, new object[] { b }));

                // Start asks the unregistered user first; Evaluate goes on once its countdown ends.
                Ui.Post(() => Ui.Click(Ui.Field<RoundButton2>(form, "btnStart")));
                var trial = Ui.WaitForForm<TrialReminderForm>();
                var evaluate = Ui.Field<RoundButton2>(trial, "btnEvaluate");
                Ui.WaitFor(() => evaluate.Enabled ? "enabled" : null, 15000);
                Ui.Run(() => Ui.Click(evaluate));

                // The converted files are MP3s named after their sources, in ConvertOutputDir.
                string[] expected = { Path.Combine(output, "first.mp3"), Path.Combine(output, "second.mp3") };
                // Waits up to 60 s until the library lists both converted paths.
                Ui.WaitFor(() => File.Exists(library) && expected.All(File.ReadAllLines(library).Contains) ? "added" : null, 60000);
                Assert.InRange(Media.Seconds(expected[0]), 1.5, 2.5);
                Assert.InRange(Media.Seconds(expected[1]), 2.5, 3.5);
            }
            finally
            {
                // Closes through the dialog's own Close button, then waits until the dialog is
                // gone.
                Ui.Run(() => Ui.Click(Ui.Field<RoundButton2>(form, "btnClose")));
                Ui.WaitClosed<iTunesForm>();
            }
        }
    }
}
