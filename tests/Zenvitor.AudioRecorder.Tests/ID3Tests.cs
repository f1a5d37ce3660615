/*
 * The ID3 Tag Editor (ID3EditForm) writes tags and a cover that ffprobe reads back; the ID3
 * Tag Identifier (ID3IdentifierForm) identifies a re-encoded catalogue track through part 001 and the
 * stand-in server, writes the tags found, reports no match for unknown audio, and stops with the trial
 * reminder after three identifications. The identification count is kept under an app name of these
 * tests (part 001 keeps it in the app data and the user registry), reset before each test and removed
 * afterwards, so the program's own count is not touched.
 */
using System;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Net;
using System.Windows.Forms;
using Microsoft.Win32;
using Xunit;
using Zenvitor.AudioRecorder.Controls;
using Zenvitor.AudioRecorder.Data;
using Zenvitor.AudioRecorder.Forms;
using Zenvitor.AudioRecorder.Processors;

namespace Zenvitor.AudioRecorder.Tests
{
    /// <summary>
    /// Shares the "app" collection, so the identification count and the main form are never used by
    /// two tests at once.
    /// </summary>
    [Collection("app")]
    public class ID3Tests : IDisposable
    {
        private const string TestAppName = "Zenvitor.ID3Tests";
        private readonly string appName;
        private readonly string dir;

        public ID3Tests()
        {
            Ui.Start();
            dir = Path.Combine(Ui.Root, "id3-" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(dir);
            // The real app name is kept here and put back in Dispose. Every identification count
            // written meanwhile belongs to TestAppName.
            appName = CommUtilities.Config.AppName;
            CommUtilities.Config.AppName = TestAppName;
            // Each test starts from zero identifications under the test app name.
            AudioIdentify.AudioIdentify.ResetIdentifiedCount();
        }

        public void Dispose()
        {
            CommUtilities.Config.AppName = appName;
            // With throwOnMissingSubKey set to false, a test that never wrote the key does not
            // make Dispose throw.
            Registry.CurrentUser.DeleteSubKeyTree(@"Software\" + TestAppName, false);
            Directory.Delete(dir, true);
        }

        /// <summary>A catalogue track fetched from the video stand-in and re-encoded, under the name.</summary>
        private string CatalogueTrack(string name)
        {
            // The source is fetched once per test, because dir is new for each instance. Later
            // names reuse it.
            string source = Path.Combine(dir, "source.mp3");
            if (!File.Exists(source))
            {
                // The client goes through the proxy at Ui.ServerUrl, which is how the
                // video.example address is answered.
                using (var client = new WebClient() { Proxy = new WebProxy(Ui.ServerUrl) })
                {
                    client.DownloadFile("http://video.example/media/t05.mp3", source);
                }
            }
            string file = Path.Combine(dir, name);
            // "-map_metadata -1" drops the source's tags, and the file is re-encoded at 44100 Hz
            // and 128 kbit/s. The copy is therefore untagged and its bytes differ from the source.
            Media.Run("ffmpeg", "-v error -y -i \"" + source + "\" -map_metadata -1 -ar 44100 -b:a 128k \"" + file + "\"");
            return file;
        }

        private string Tone(string name)
        {
            string file = Path.Combine(dir, name);
            Media.Run("ffmpeg", "-v error -y -f lavfi -i sine=frequency=440:duration=40 \"" + file + "\"");
            return file;
        }

        /// <summary>The format tags ffprobe reads, as "key=value" lines (keys in lower case).</summary>
        private static string[] Probe(string file)
        {
            // "nw=1" prints bare key=value lines with no section wrappers. The "TAG:" prefix is
            // removed and the line lower-cased, so "TAG:title=Edited Title" becomes "title=edited
            // title". A codec_type line is added for each stream.
            return Media.Run("ffprobe", "-v error -show_entries format_tags:stream=codec_type -of default=nw=1 \"" + file + "\"")
                .Split('\n').Select(l => l.Trim().Replace("TAG:", "").ToLowerInvariant()).ToArray();
        }

        /// <summary>Opens the identifier, identifies the files and waits until it is done.</summary>
        private ID3IdentifierForm Identify(params string[] files)
        {
            // Posted, because ShowDialog blocks until the form closes.
            Ui.Post(() =>
            {
                using (var form = new ID3IdentifierForm())
                {
                    form.ShowDialog(AudioRecorderForm.Instance);
                }
            });
            var identifier = Ui.WaitForForm<ID3IdentifierForm>();
            Ui.Run(() =>
            {
                // Returns as soon as identification starts. Callers wait with WaitIdle, or for a
                // form it raises.
                identifier.AddFiles(files);
                identifier.StartIdentify();
            });
            return identifier;
        }

        private static string[] Statuses(ID3IdentifierForm form)
        {
            // Sub-item 4 of each list row is its status text.
            return Ui.Run(() => Ui.Field<ListView>(form, "lvFiles").Items.Cast<ListViewItem>().Select(i => i.SubItems[4].Text).ToArray());
        }

        private static void WaitIdle(ID3IdentifierForm form)
        {
            // The Identify button being enabled again is taken as the end of the run, allowing up
            // to 120 s.
            Ui.WaitFor(() => Ui.Field<RoundButton2>(form, "btnIdentify").Enabled ? "done" : null, 120000);
        }

        private static void Close(Form form)
        {
            Ui.Run(() => form.Close());
        }

        [Fact]
        public void EditorSavesTagsAndCoverThatFfprobeReads()
        {
            string file = Tone("edit.mp3");
            var editor = Ui.Run(() => new ID3EditForm());
            Ui.Post(() => editor.ShowDialog(AudioRecorderForm.Instance));
            Ui.WaitForForm<ID3EditForm>();
            Ui.Run(() =>
            {
                editor.TrackFile = new Track(file);
                Ui.Field<RoundTextBox>(editor, "txtTitle").Text = "Edited Title";
                Ui.Field<RoundTextBox>(editor, "txtArtist").Text = "Edited Artist";
                Ui.Field<RoundTextBox>(editor, "txtAlbum").Text = "Edited Album";
                Ui.Field<RoundTextBox>(editor, "txtYear").Text = "1999";
                Ui.Field<PictureBox>(editor, "picImg").Image = new Bitmap(32, 32);
            });

            // Posted, because saving opens the trial reminder and then a message box, and both
            // have to be answered before it returns.
            Ui.Post(() => Ui.Click(Ui.Field<RoundButton2>(editor, "btnSave")));
            // The unregistered copy is reminded of the trial first; the save goes on after it.
            var trial = Ui.WaitForForm<TrialReminderForm>();
            Ui.Run(() => Ui.Click(Ui.Field<RoundButton2>(trial, "btnEvaluate")));
            var done = Ui.WaitForForm<MessageBoxForm>();
            Assert.Equal(CommUtilities.Lang.Get("ID3TagsSuccess"), Ui.Run(() => Ui.Field<Label>(done, "lblMessage").Text));
            Close(done);
            Assert.True(Ui.Run(() => editor.Saved));
            Close(editor);
            Ui.WaitClosed<ID3EditForm>();

            string[] tags = Probe(file);
            Assert.Contains("title=edited title", tags);
            Assert.Contains("artist=edited artist", tags);
            Assert.Contains("album=edited album", tags);
            // Either a date or a year key starting with 1999 is accepted.
            Assert.Contains(tags, t => t.StartsWith("date=1999") || t.StartsWith("year=1999"));
            // The cover is the file's attached picture stream.
            Assert.Contains("codec_type=video", tags);
        }

        [Fact]
        public void IdentifierFindsACatalogueTrackAndWritesItsTags()
        {
            string file = CatalogueTrack("song.mp3");
            var form = Identify(file);
            WaitIdle(form);

            var row = Ui.Run(() => Ui.Field<ListView>(form, "lvFiles").Items[0]);
            // The row is selected before the cover box is checked.
            Ui.Run(() => row.Selected = true);
            Assert.Equal(new[] { "Odd Harmonics", "The Squares", "Duty Cycle" }, Ui.Run(() => new[] { row.SubItems[1].Text, row.SubItems[2].Text, row.SubItems[3].Text }));
            Assert.NotNull(Ui.Run(() => Ui.Field<PictureBox>(form, "picCover").Image));
            // One matched file counts as one identification.
            Assert.Equal(1, AudioIdentify.AudioIdentify.IdentifiedCount());

            Ui.Run(() => form.WriteTags());
            Assert.Equal(new[] { CommUtilities.Lang.Get("ID3TagsWritten") }, Statuses(form));
            Close(form);
            string[] tags = Probe(file);
            Assert.Contains("title=odd harmonics", tags);
            Assert.Contains("artist=the squares", tags);
            Assert.Contains("album=duty cycle", tags);
            Assert.Contains("codec_type=video", tags);
        }

        [Fact]
        public void IdentifierReportsNoMatchForUnknownAudio()
        {
            var form = Identify(Tone("tone.mp3"));
            WaitIdle(form);

            Assert.Equal(new[] { CommUtilities.Lang.Get("ID3NoMatch") }, Statuses(form));
            Assert.False(Ui.Run(() => Ui.Field<RoundButton2>(form, "btnSave").Enabled));
            Assert.Equal(0, AudioIdentify.AudioIdentify.IdentifiedCount());
            Close(form);
        }

        [Fact]
        public void TrialStopsWithTheReminderAfterThreeIdentifications()
        {
            // Four separately re-encoded copies of one catalogue track. Each one would match.
            string[] files = Enumerable.Range(1, 4).Select(i => CatalogueTrack("song" + i + ".mp3")).ToArray();
            var form = Identify(files);

            // The reminder can take up to 240 s, since it appears only after three files have been
            // identified.
            var trial = Ui.WaitForForm<TrialReminderForm>(240000);
            Assert.Equal(0, MusicIdentifyProcessor.TrialLeftTimes);
            Assert.True(Ui.Run(() => trial.DisableEvalute));
            // With the trial used up, the reminder's last button only cancels.
            Ui.Run(() => Ui.Click(Ui.Field<RoundButton2>(trial, "btnEvaluate")));
            WaitIdle(form);

            string identified = CommUtilities.Lang.Get("ID3Identified");
            // The first three files are identified. The fourth is never processed and keeps an
            // empty status.
            Assert.Equal(new[] { identified, identified, identified, "" }, Statuses(form));
            Assert.Equal(CommUtilities.Lang.Get("Limitations4"), Ui.Run(() => Ui.Field<Label>(form, "lblStatus").Text));
            Assert.Equal(3, AudioIdentify.AudioIdentify.IdentifiedCount());
            Close(form);
        }
    }
}
