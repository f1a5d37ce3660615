/*
 * The CD Ripper dialog (CDRipperForm), opened from the Tools menu, over part 003 and the
 * drive stand-in whose disc is a folder holding two tracks of a catalogue album of the stand-in
 * server (The Sines, "Pure Tones": Morning Sine 184 s, Quiet Carrier 207 s); CDDB answers from the
 * server. The CD Burner dialog only points to the system's help.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Net;
using System.Windows.Forms;
using Xunit;
using Zenvitor.AudioRecorder.Controls;
using Zenvitor.AudioRecorder.Forms;
using Zenvitor.CommUtilities;

namespace Zenvitor.AudioRecorder.Tests
{
    [Collection("app")]
    public class CDRipperFormTests : IDisposable
    {
        /// <summary>
        /// One disc folder is shared by every test and filled only once; the output folder is new
        /// for each instance.
        /// </summary>
        private readonly string disc;
        private readonly string output;

        public CDRipperFormTests()
        {
            Ui.Start();
            Ui.Run(() => AudioRecorderForm.ShowForm());
            disc = Path.Combine(Ui.Root, "cd");
            // The "N" format gives 32 hex digits without dashes, so each test rips into its own
            // folder.
            output = Path.Combine(Ui.Root, "rip-" + Guid.NewGuid().ToString("N"));
            if (!Directory.Exists(disc))
            {
                Directory.CreateDirectory(disc);
                // The downloads go through a proxy at Ui.ServerUrl, so they are answered by the
                // test server.
                using (var client = new WebClient() { Proxy = new WebProxy(Ui.ServerUrl) })
                {
                    client.DownloadFile("http://video.example/media/t01.mp3", Path.Combine(disc, "01.mp3"));
                    client.DownloadFile("http://video.example/media/t02.mp3", Path.Combine(disc, "02.mp3"));
                }
            }
            // AnEmptyDriveShowsAsNotReady points this variable at an empty folder instead.
            Environment.SetEnvironmentVariable("ZENVITOR_CD_FOLDER", disc);
        }

        public void Dispose()
        {
            // Sets the variable back to the two-track folder after any test changed it. Deleting
            // the output can fail when nothing was ripped, so errors are ignored.
            Environment.SetEnvironmentVariable("ZENVITOR_CD_FOLDER", disc);
            try
            {
                Directory.Delete(output, true);
            }
            catch
            {
            }
        }

        private static CDRipperForm Open()
        {
            Ui.Post(() => Ui.Field<ToolStripMenuItem>(AudioRecorderForm.Instance, "tsmiCDRipper").PerformClick());
            return Ui.WaitForForm<CDRipperForm>();
        }

        private static void Close(Form form)
        {
            Ui.Run(() => form.Close());
            Ui.WaitFor(() => form.Visible ? null : "closed");
        }

        private static string[] Column(CDRipperForm form, int column)
        {
            // Reads one text column from the track list; the tests use 1 for titles, 2 for lengths
            // and 3 for progress.
            return Ui.Run(() => Ui.Field<ListView>(form, "lvTracks").Items.Cast<ListViewItem>().Select(i => i.SubItems[column].Text).ToArray());
        }

        private static string Text(Control form, string name)
        {
            return Ui.Run(() => Ui.Field<Control>(form, name).Text);
        }

        /// <summary>Waits for the CDDB titles, then rips the tracks to MP3 into the folder.</summary>
        private void Rip(CDRipperForm form)
        {
            // The second title appears only after the CDDB answer, so its presence shows the
            // titles have been filled in.
            Ui.WaitFor(() => Column(form, 1).Contains("Quiet Carrier") ? "titles" : null, 30000);
            Ui.Run(() =>
            {
                Ui.Field<TextBox>(form, "txtOutputDir").Text = output;
                var formats = Ui.Field<ComboBox>(form, "cboFormat");
                formats.SelectedIndex = formats.Items.IndexOf("MP3");
                Ui.Click(Ui.Field<RoundButton2>(form, "btnRip"));
            });
        }

        [Fact]
        public void ListsTheDriveAndItsTracksWithTheAlbumInfo()
        {
            var form = Open();
            try
            {
                // Waits up to 30 s for the album line from CDDB.
                Ui.WaitFor(() => Ui.Field<Label>(form, "lblAlbum").Text.Contains("Pure Tones") ? "album" : null, 30000);
                Assert.Equal(1, Ui.Run(() => Ui.Field<ComboBox>(form, "cboDrives").Items.Count));
                Assert.Equal(Lang.Get("CDRipperReady"), Text(form, "lblState"));
                string album = Text(form, "lblAlbum");
                Assert.Contains("The Sines", album);
                Assert.Contains("2011", album);
                Ui.WaitFor(() => Column(form, 1).Contains("Quiet Carrier") ? "titles" : null);
                Assert.Equal(new[] { "Morning Sine", "Quiet Carrier" }, Column(form, 1));
                // The lengths are 184 s and 207 s, shown as minutes and seconds: 03:04 and 03:27.
                Assert.Equal(new[] { "03:04", "03:27" }, Column(form, 2));
            }
            finally
            {
                Close(form);
            }
        }

        [Fact]
        public void RipsBothTracksToMp3()
        {
            var form = Open();
            try
            {
                Rip(form);
                // Once Cancel is disabled the rip is over, and WaitFor returns the status text; it
                // waits up to 120 s.
                Assert.Equal(Lang.Get("RipCompleted"), Ui.WaitFor(() => Ui.Field<RoundButton2>(form, "btnCancel").Enabled ? null : Text(form, "lblStatus"), 120000));

                Assert.Equal(new[] { "100%", "100%" }, Column(form, 3));
                // The files take the track titles as names and must last within 1 s of 184 s and
                // 207 s.
                Assert.InRange(Media.Seconds(Path.Combine(output, "Morning Sine.mp3")), 183, 185);
                Assert.InRange(Media.Seconds(Path.Combine(output, "Quiet Carrier.mp3")), 206, 208);
            }
            finally
            {
                Close(form);
            }
        }

        [Fact]
        public void CancelStopsARip()
        {
            var form = Open();
            try
            {
                Rip(form);
                // Waits for any progress cell to show a percentage before cancelling.
                Ui.WaitFor(() => Column(form, 3).Any(p => p.EndsWith("%")) ? "ripping" : null, 30000);
                var watch = Stopwatch.StartNew();
                Ui.Run(() => Ui.Click(Ui.Field<RoundButton2>(form, "btnCancel")));

                Assert.Equal(Lang.Get("RipStopped"), Ui.WaitFor(() => Ui.Field<RoundButton2>(form, "btnCancel").Enabled ? null : Text(form, "lblStatus"), 10000));
                Assert.True(watch.Elapsed.TotalSeconds < 10);
                Assert.Contains(Lang.Get("Stopped"), Column(form, 3));
                // The track being ripped leaves no file.
                Assert.True(Directory.GetFiles(output).Length <= 1);
            }
            finally
            {
                Close(form);
            }
        }

        [Fact]
        public void AnEmptyDriveShowsAsNotReady()
        {
            string empty = Path.Combine(Ui.Root, "cd-empty");
            Directory.CreateDirectory(empty);
            Environment.SetEnvironmentVariable("ZENVITOR_CD_FOLDER", empty);
            var form = Open();
            try
            {
                Assert.Equal(Lang.Get("CDRipperNotReady"), Text(form, "lblState"));
                Assert.Empty(Column(form, 1));
                // With no tracks, Rip stays disabled.
                Assert.False(Ui.Run(() => Ui.Field<RoundButton2>(form, "btnRip").Enabled));
            }
            finally
            {
                Close(form);
            }
        }

        [Fact]
        public void TheBurnerOpensTheHelpOnBurningWithThePlayer()
        {
            Ui.Post(() => Ui.Field<ToolStripMenuItem>(AudioRecorderForm.Instance, "tsmiCDBurner").PerformClick());
            var form = Ui.WaitForForm<CDBurnerForm>();
            try
            {
                // Find searches nested controls as well, and Single requires exactly one link
                // named lnkHelp.
                var link = Ui.Run(() => (LinkLabel)form.Controls.Find("lnkHelp", true).Single());
                // Calls the protected OnLinkClicked by reflection with the label's first link.
                Ui.Run(() => typeof(LinkLabel).GetMethod("OnLinkClicked", System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.NonPublic)
                    .Invoke(link, new object[] { new LinkLabelLinkClickedEventArgs(link.Links[0]) }));
                // Ui.Opened lists what the app was asked to open; the help address must appear
                // within 5 s.
                Assert.NotNull(Ui.WaitFor(() => Ui.Opened().Contains(Url.CDHelp) ? "opened" : null, 5000));
            }
            finally
            {
                Close(form);
            }
        }
    }
}
