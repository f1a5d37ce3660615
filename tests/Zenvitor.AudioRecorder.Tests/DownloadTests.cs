/*
 * The Download page (DownloadContent), the queue (DownloadProcessor, DownTrack) and Video
 * to MP3, against the stand-in video site (stubs/server/services/video.py) through the video helper.
 * A page of the site becomes an MP3 of the track's length in the download folder and lands in the
 * downloaded list; so does a search result; pause and resume; a bad address fails with its log;
 * the lists come back after a restart.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Threading;
using System.Windows.Forms;
using Xunit;
using Zenvitor.AudioRecorder.Controls;
using Zenvitor.AudioRecorder.Data;
using Zenvitor.AudioRecorder.Forms;
using Zenvitor.AudioRecorder.IO;
using Zenvitor.AudioRecorder.Processors;
using Zenvitor.MusicDownloader;
using Zenvitor.SearchMusic;

namespace Zenvitor.AudioRecorder.Tests
{
    /// <summary>
    /// The "app" collection makes xUnit run these tests one after another and never alongside other
    /// tests of that collection. They all drive the one main form, the static download queue and
    /// the shared AppConfig values, so running them in parallel would mix their effects.
    /// </summary>
    [Collection("app")]
    public class DownloadTests
    {
        /// <summary>
        /// Every queued video address is this prefix plus an id such as "t02". The test file
        /// expects a different track length for each id, for example 207 s for "t02" and 231 s for
        /// "t04".
        /// </summary>
        private const string Site = "http://video.example/watch?v=";
        private readonly DownloadContent page;

        /// <summary>
        /// xUnit builds a fresh instance for each test, so each test switches the main form to the
        /// Download content again and points the downloader's helper file at the path
        /// SearchPageTests.StubFile gives for "yt-dlp". The page is then read from the form's
        /// private contentDownload field.
        /// </summary>
        public DownloadTests()
        {
            Ui.Start();
            Zenvitor.MusicDownloader.Config.VideoHelperFile = SearchPageTests.StubFile("yt-dlp");
            page = Ui.Run(() =>
            {
                AudioRecorderForm.ShowContent(ContentType.Download, 0);
                return Ui.Field<DownloadContent>(AudioRecorderForm.Instance, "contentDownload");
            });
        }

        /// <summary>
        /// Reads a grid of the page by its field name: "gridDownloading" holds the queue and
        /// "gridDownloaded" holds the finished tracks.
        /// </summary>
        private DataGridView Grid(string name)
        {
            return Ui.Field<DataGridView>(page, name);
        }

        /// <summary>The track shown in the downloaded list with that file, once it is there.</summary>
        private Track WaitDownloaded(string file, int timeoutMs = 60000)
        {
            // Used like every Ui.WaitFor call in these tests, with a function that yields null
            // until it is satisfied. Each row's Tag is cast to Track, and the first track whose
            // FullPath equals the file is returned. It is null while no row matches.
            return Ui.WaitFor(() => Grid("gridDownloaded").Rows.Cast<DataGridViewRow>().Select(r => (Track)r.Tag)
                .FirstOrDefault(t => t.FullPath == file), timeoutMs);
        }

        /// <summary>
        /// Names a fresh mp3 in the download folder from the given name, a dash and the first six
        /// hex digits of a new GUID ("N" format has no dashes). For example, "paused" gives
        /// something like "paused-3f9a1c.mp3", so runs and tests do not meet on one file name.
        /// </summary>
        private static string NewFile(string name)
        {
            return Path.Combine(AppConfig.DownOutputDir, name + "-" + Guid.NewGuid().ToString("N").Substring(0, 6) + ".mp3");
        }

        /// <summary>
        /// Clears the selection first, so the button acts on this track's row alone. Single throws
        /// if the track is not in the queue grid, or is there more than once.
        /// </summary>
        private void ClickOn(string button, DownTrack dtrack)
        {
            Ui.Run(() =>
            {
                var grid = Grid("gridDownloading");
                grid.ClearSelection();
                grid.Rows.Cast<DataGridViewRow>().Single(r => r.Tag == dtrack).Selected = true;
                Ui.Click(Ui.Field<RoundButton2>(page, button));
            });
        }

        [Fact]
        public void VideoToMp3QueuesAValidUrlThatBecomesAnMp3InTheDownloadedList()
        {
            // The event's sender is the DownTrack being queued. Capturing it here is how the test
            // learns which track the dialog created.
            DownTrack queued = null;
            EventHandler adding = (s, e) => queued = (DownTrack)s;
            DownloadProcessor.OnAddingToDownload += adding;
            // Posted rather than run, because ShowDialog does not return until the dialog closes.
            // The test goes on and finds the open dialog with WaitForForm.
            Ui.Post(() =>
            {
                using (var form = new VideoToMP3Form())
                {
                    form.ShowDialog(AudioRecorderForm.Instance);
                }
            });
            var dialog = Ui.WaitForForm<VideoToMP3Form>();
            Ui.Run(() =>
            {
                var url = Ui.Field<TextBox>(dialog, "txtUrl");
                var ok = Ui.Field<RoundButton2>(dialog, "btnOK");
                // The OK button follows the address text: free text disables it, and a Site
                // address enables it.
                url.Text = "not a video address";
                Assert.False(ok.Enabled);
                url.Text = Site + "t02";
                Assert.True(ok.Enabled);
                Ui.Click(ok);
            });
            Ui.WaitClosed<VideoToMP3Form>();

            // The event is static, so the handler is removed here, where it would otherwise keep
            // firing for tracks queued by later tests.
            DownloadProcessor.OnAddingToDownload -= adding;
            Assert.Equal(Site + "t02", queued.Url);
            string file = queued.FullPath;
            Track done = WaitDownloaded(file);

            // GetDirectoryName gives no trailing slash, so the configured folder is trimmed of one
            // before comparing.
            Assert.Equal(AppConfig.DownOutputDir.TrimEnd('/'), Path.GetDirectoryName(file));
            // A precision of 0 compares the measured length rounded to whole seconds.
            Assert.Equal(207, Media.Seconds(file), 0);
            // Track.Duration is in milliseconds. The range allows one second either side of 207 s.
            Assert.InRange(done.Duration, 206000, 208000);
        }

        [Fact]
        public void SearchResultsAreLookedUpAndDownloadedOneAtATime()
        {
            var items = new[] { new TrackItem { GUID = Guid.NewGuid().ToString(), ArtistName = "The Sines", TrackName = "Phase Lock", AlbumName = "Pure Tones", Duration = 163 },
                                new TrackItem { GUID = Guid.NewGuid().ToString(), ArtistName = "The Squares", TrackName = "Odd Harmonics", AlbumName = "Duty Cycle", Duration = 198 } };
            var tracks = items.Select(i => new DownTrack(i)).ToArray();
            // TrackItem.Duration is in seconds and DownTrack keeps milliseconds, so 163 becomes
            // 163000.
            Assert.Equal(163000, tracks[0].Duration);
            foreach (var t in tracks)
            {
                DownloadProcessor.AddToDownload(t, true);
            }

            // Polls every 20 ms, for at most 60 s, and records the highest number of these tracks
            // seen at once in the connection or downloading state. Expecting 1 shows the queue
            // works on one track at a time.
            int mostAtOnce = 0;
            var watch = Stopwatch.StartNew();
            while (tracks.Any(t => t.DownloadState != enumDownloadState.STATE_COMPLETED) && watch.ElapsedMilliseconds < 60000)
            {
                mostAtOnce = Math.Max(mostAtOnce, tracks.Count(t => t.DownloadState == enumDownloadState.STATE_CONNECTION || t.DownloadState == enumDownloadState.STATE_DOWNLOADING));
                Thread.Sleep(20);
            }

            Assert.Equal(1, mostAtOnce);
            // The file name comes from the track name alone, not from the artist, plus ".mp3".
            Assert.Equal(Path.Combine(AppConfig.DownOutputDir, "Phase Lock.mp3"), tracks[0].FullPath);
            // A name that holds a slash still names a file in the download folder.
            var slashed = new TrackItem { GUID = Guid.NewGuid().ToString(), ArtistName = "The Sines", TrackName = "Sine/Cosine", Duration = 100 };
            // "Sine/Cosine" loses its slash and becomes "SineCosine.mp3".
            Assert.Equal(Path.Combine(AppConfig.DownOutputDir, "SineCosine.mp3"), new DownTrack(slashed).FullPath);
            WaitDownloaded(tracks[1].FullPath);
            // The tag is written just after the completed state; the length is read once it is in.
            Ui.WaitFor(() => Zenvitor.Utils.ID3.Tag.GetTag(tracks[1].FullPath, false)?.Performer == "The Squares" ? "tagged" : null, 10000);
            // The null-conditional check keeps the poll going while the file has no readable tag
            // yet.
            Ui.WaitFor(() => Zenvitor.Utils.ID3.Tag.GetTag(tracks[0].FullPath, false)?.Performer == "The Sines" ? "tagged" : null, 10000);
            Assert.Equal(163, Media.Seconds(WaitDownloaded(tracks[0].FullPath).FullPath), 0);
        }

        /// <summary>
        /// Pauses the track once pauseWhen holds, checks that it stays paused with no file, resumes it
        /// and checks the one whole file; gives the log as it was while paused.
        /// </summary>
        private string PauseAndResume(string video, int seconds, Func<DownTrack, bool> pauseWhen, int timeoutMs)
        {
            // The file name comes from NewFile, so the check that exactly one file matches its
            // stem cannot be satisfied by another test's file.
            var dtrack = new DownTrack(Site + video, NewFile("paused"));
            DownloadProcessor.AddToDownload(dtrack, true);
            Ui.WaitFor(() => pauseWhen(dtrack) ? "pause now" : null, timeoutMs);

            ClickOn("btnPause", dtrack);
            // Three seconds give the queue time to act on the pause. Both the state and the
            // missing file are then checked.
            Thread.Sleep(3000);
            Assert.Equal(enumDownloadState.STATE_PAUSED, dtrack.DownloadState);
            Assert.False(File.Exists(dtrack.FullPath));
            string pausedLog = dtrack.LogText;
            Assert.Contains("# Paused #", pausedLog);

            ClickOn("btnResume", dtrack);
            WaitDownloaded(dtrack.FullPath);
            Assert.Equal(seconds, Media.Seconds(dtrack.FullPath), 0);
            // The pattern is the file's stem plus "*". A leftover partial file, or a second copy
            // such as "... (1).mp3", would also match and make Single fail.
            Assert.Single(Directory.GetFiles(AppConfig.DownOutputDir, Path.GetFileNameWithoutExtension(dtrack.FullPath) + "*"));
            return pausedLog;
        }

        [Fact]
        public void PauseHoldsADownloadAndResumeFinishesIt()
        {
            // Pauses while the track is still in the connection state, at most 15 s after queuing.
            PauseAndResume("t04", 231, t => t.DownloadState == enumDownloadState.STATE_CONNECTION, 15000);
        }

        [Fact]
        public void PauseWhileConvertingStopsItAndResumeFinishesOnce()
        {
            // Pauses only once conversion has reported progress. A paused log without "Write ID3
            // Tag" shows the tag step had not run when it stopped.
            string pausedLog = PauseAndResume("t09", 242, t => t.DownloadState == enumDownloadState.STATE_PROCESSING && t.ConvertProcess > 0, 60000);
            Assert.DoesNotContain("Write ID3 Tag", pausedLog);
        }

        /// <summary>A file of the track's name is there already, and the track is downloaded twice.</summary>
        [Fact]
        public void ATakenNameGetsTheDownloadersFreeName()
        {
            string taken = Path.Combine(AppConfig.DownOutputDir, "Clipping Point.mp3");
            // Writes a 2-second sine tone under the track's own name. "-y" overwrites a file left
            // by an earlier run.
            Media.Run("ffmpeg", "-loglevel error -y -f lavfi -i sine=duration=2 \"" + taken + "\"");
            var item = new TrackItem { GUID = Guid.NewGuid().ToString(), ArtistName = "The Squares", TrackName = "Clipping Point", AlbumName = "Duty Cycle", Duration = 176 };
            // The same item queued twice gives both tracks the same wanted name.
            var tracks = new[] { new DownTrack(item), new DownTrack(item) };
            foreach (var t in tracks)
            {
                DownloadProcessor.AddToDownload(t, true);
            }

            Ui.WaitFor(() => tracks.All(t => t.DownloadState == enumDownloadState.STATE_COMPLETED) ? "done" : null, 60000);
            Assert.Equal(new[] { "Clipping Point (1).mp3", "Clipping Point (2).mp3" }, tracks.Select(t => Path.GetFileName(t.FullPath)));
            foreach (var t in tracks)
            {
                Assert.Equal(176, Media.Seconds(WaitDownloaded(t.FullPath).FullPath), 0);
            }
            Assert.Equal(2, Media.Seconds(taken), 0);
        }

        [Fact]
        public void ABadAddressFailsWithItsLog()
        {
            var dtrack = new DownTrack(Site + "nosuchvideo", NewFile("bad"));
            DownloadProcessor.AddToDownload(dtrack, true);

            Ui.WaitFor(() => dtrack.DownloadState == enumDownloadState.STATE_ERROR ? "failed" : null, 60000);

            // The log must record the third retry before the track ends in the error state.
            Assert.Contains("RETRY 3", dtrack.LogText);
            // Each try closes the temp file, so the next one opens it again.
            Assert.DoesNotContain("Sharing violation", dtrack.LogText);
            Assert.Contains("STATE_ERROR", dtrack.LogText);
            // Cell 2 of the queue row is a process cell, and its status has to show Failed.
            Assert.Equal(DataGridViewProcessCell.CellStatus.Failed, Ui.Run(() =>
                ((DataGridViewProcessCell)Grid("gridDownloading").Rows.Cast<DataGridViewRow>().Single(r => r.Tag == dtrack).Cells[2]).Status));
            // Posted, so the test is not held while the logs form is open.
            Ui.Post(() => ClickOn("btnLogs", dtrack));
            var logs = Ui.WaitForForm<DownloadLogsForm>();
            Assert.Contains("nosuchvideo", Ui.Run(() => Ui.Field<TextBox>(logs, "textBox").Text));
            Ui.Run(() => logs.Close());
            ClickOn("btnRemove", dtrack);
            // Waits until no queue row still has this track as its Tag.
            Ui.WaitFor(() => Grid("gridDownloading").Rows.Cast<DataGridViewRow>().Any(r => r.Tag == dtrack) ? null : "removed");
        }

        /// <summary>
        /// The queue as the exit saves it and the start restores it (paused, with its tags and
        /// format), and the downloaded list as a restarted page reads it.
        /// </summary>
        [Fact]
        public void ListsSurviveARestart()
        {
            // The format is set to FLAC only while the track is built, then set back. A restored
            // format of FLAC therefore shows the format is saved with the track, since the config
            // says MP3 when the list is loaded.
            AppConfig.DownOutputFormat = "FLAC";
            var queued = new DownTrack(new TrackItem { GUID = Guid.NewGuid().ToString(), ArtistName = "The Saws", TrackName = "Blue Ramp", AlbumName = "Rising Edge", Duration = 254 }, Site + "t07");
            AppConfig.DownOutputFormat = "MP3";
            var list = new TrackList();
            list.AddTrack(queued);
            DownloadIO.SaveDownloadingItems(list);

            var restored = DownloadIO.LoadDwonloadingItems().Single();

            Assert.Equal(queued.Url, restored.Url);
            Assert.Equal(queued.FullPath, restored.FullPath);
            Assert.Equal("FLAC", restored.DownloadFormat);
            Assert.Equal("Rising Edge", restored.ID3Album);
            // Duration is restored in milliseconds, while the TrackItem keeps seconds: 254 s
            // becomes 254000.
            Assert.Equal(254000, restored.Duration);
            Assert.Equal(254, restored.TrackItem.Duration);
            Assert.Equal(enumDownloadState.STATE_PAUSED, restored.DownloadState);

            var file = NewFile("kept");
            // 417 zero bytes, matching the Size given to the saved track.
            File.WriteAllBytes(file, new byte[417]);
            var completed = new TrackList();
            completed.AddTrack(new Track(file) { Duration = 123000, Size = 417, DateAdded = "2026-01-02" });
            DownloadIO.SaveCompletedItems(completed);
            Ui.Run(() =>
            {
                // A new page reads the saved completed list when initialised. Single requires
                // exactly one row, so the saved list replaces whatever was there before.
                var again = new DownloadContent();
                again.OnInitialize();
                var row = Ui.Field<DataGridView>(again, "gridDownloaded").Rows.Cast<DataGridViewRow>().Single();
                // Closing happens before the asserts, which read the row captured above.
                again.OnFormClosing();
                Assert.Equal(file, ((Track)row.Tag).FullPath);
                Assert.Equal(123000, ((Track)row.Tag).Duration);
            });
        }
    }
}
