/*
 * The Search page (SearchContent) searches through part 009 (Music) against the stand-in
 * music service and video helper, lists the tracks, loads more, and hands a result to the player
 * and to the download list.
 */
using System;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using Xunit;
using Zenvitor.AudioPlayer;
using Zenvitor.AudioRecorder.Controls;
using Zenvitor.AudioRecorder.Processors;
using Zenvitor.CommUtilities;
using Zenvitor.SearchMusic;

namespace Zenvitor.AudioRecorder.Tests
{
    [Collection("app")]
    public class SearchPageTests
    {
        private readonly SearchContent page;

        /// <summary>
        /// xUnit builds a new instance for every test, so this runs before each one: Ui.Start
        /// starts the program on its first call and on later calls only closes leftover dialogs and
        /// waits for posted actions.
        /// </summary>
        public SearchPageTests()
        {
            Ui.Start();
            // What ZENVITOR_VIDEO_HELPER gives the program when start.sh runs it.
            Zenvitor.MusicDownloader.Config.VideoHelperFile = StubFile("yt-dlp");
            // Showing the page and reading its field go through Ui.Run because the controls belong
            // to the UI thread.
            page = Ui.Run(() =>
            {
                AudioRecorderForm.ShowContent(ContentType.Search);
                return Ui.Field<SearchContent>(AudioRecorderForm.Instance, "contentSearch");
            });
        }

        /// <summary>A file of the stand-in server's folder (stubs/server).</summary>
        internal static string StubFile(string name)
        {
            // The walk starts at the output folder and climbs parent folders until one holds
            // stubs/server; if no folder up the tree has it, dir becomes null and dir.FullName
            // throws.
            var dir = new DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory);
            while (!Directory.Exists(Path.Combine(dir.FullName, "stubs", "server")))
            {
                dir = dir.Parent;
            }
            return Path.Combine(dir.FullName, "stubs", "server", name);
        }

        /// <summary>
        /// Ui.Field reads the private grid by name; a renamed field makes GetField return null and
        /// the lookup throw.
        /// </summary>
        private DataGridView Results
        {
            get { return Ui.Field<DataGridView>(page, "dgvResults"); }
        }

        private string Status
        {
            // Status is read again on the UI thread at each use, so it shows the label as it
            // stands after the last wait.
            get { return Ui.Run(() => Ui.Field<Label>(page, "lblStatus").Text); }
        }

        /// <summary>Types the keyword, picks the type, clicks Search and waits for the end.</summary>
        private string[] Search(string keyword, int typeIndex = 0)
        {
            // Keyword, type and click go in one UI-thread call, so both values are set before the
            // click handler runs.
            Ui.Run(() =>
            {
                Ui.Field<RoundTextBox>(page, "txtKeyword").Text = keyword;
                Ui.Field<RoundDropDownList>(page, "cboType").ComboBox.SelectedIndex = typeIndex;
                Ui.Click(Ui.Field<RoundButton2>(page, "btnSearch"));
            });
            // The method returns only once IsSearching is false, so the names reflect the finished
            // search.
            return WaitForResults();
        }

        private string[] WaitForResults()
        {
            // WaitFor needs a non-null reference, so "done" stands for true; it polls every 100 ms
            // and throws TimeoutException after 30 s.
            Ui.WaitFor(() => page.IsSearching ? null : "done", 30000);
            // Names come back in grid order; each colTrack value is cast to string.
            return Ui.Run(() => Results.Rows.Cast<DataGridViewRow>().Select(r => (string)r.Cells["colTrack"].Value).ToArray());
        }

        /// <summary>The widths of the covers, once every row has one (they follow the rows).</summary>
        private int[] CoverWidths()
        {
            // Covers can arrive after the rows, so this polls until no colCover cell is null,
            // using WaitFor's default 15 s limit.
            Ui.WaitFor(() => Results.Rows.Cast<DataGridViewRow>().All(r => r.Cells["colCover"].Value != null) ? "covers" : null);
            return Ui.Run(() => Results.Rows.Cast<DataGridViewRow>().Select(r => ((System.Drawing.Image)r.Cells["colCover"].Value).Width).ToArray());
        }

        private TrackItem SelectRow(int index)
        {
            return Ui.Run(() =>
            {
                Results.ClearSelection();
                Results.CurrentCell = Results.Rows[index].Cells["colTrack"];
                Results.Rows[index].Selected = true;
                // The row's Tag holds its TrackItem, returned so a test can compare it with what
                // the player or download list received.
                return (TrackItem)Results.Rows[index].Tag;
            });
        }

        [Fact]
        public void SearchingAWordListsItsTracksWithCovers()
        {
            // The names are sorted before comparing, so the order of the returned results does not
            // matter.
            Assert.Equal(new[] { "Night Drive", "Night Sweep" }, Search("night").OrderBy(n => n));

            // The expected text is the localized count format with 2 filled in, one per row.
            Assert.Equal(string.Format(Lang.Get("SearchResultCount"), 2), Status);
            Assert.Equal(new[] { 64, 64 }, CoverWidths());
            Ui.Run(() =>
            {
                foreach (DataGridViewRow row in Results.Rows)
                {
                    Assert.NotEqual("", row.Cells["colAlbum"].Value);
                    Assert.Matches(@"^\d+:\d\d$", (string)row.Cells["colDuration"].Value);
                }
                // With two results Load More is expected to stay disabled; contrast the ten-row
                // page below, where it is enabled.
                Assert.False(Ui.Field<RoundButton2>(page, "btnLoadMore").Enabled);
            });
        }

        [Fact]
        public void LoadMoreAddsTheNextPage()
        {
            // "the" fills a first page of 10 rows, which leaves Load More enabled.
            Assert.Equal(10, Search("the").Length);
            Assert.True(Ui.Run(() => Ui.Field<RoundButton2>(page, "btnLoadMore").Enabled));

            Ui.Run(() => Ui.Click(Ui.Field<RoundButton2>(page, "btnLoadMore")));
            // The grid holds old and new rows together, so 12 means two rows were appended.
            string[] all = WaitForResults();

            Assert.Equal(12, all.Length);
            // Twelve distinct names show the second page repeats no track of the first.
            Assert.Equal(12, all.Distinct().Count());
            // Tracks of one album share a cover file, which is loaded once for all of them.
            Assert.All(CoverWidths(), w => Assert.Equal(64, w));
            // Once the last page is in, Load More is disabled again.
            Assert.False(Ui.Run(() => Ui.Field<RoundButton2>(page, "btnLoadMore").Enabled));
        }

        [Fact]
        public void ArtistSearchListsTheArtistsTracks()
        {
            // Type index 1 searches by artist; the three sorted names are that artist's tracks.
            Assert.Equal(new[] { "Blue Ramp", "Night Sweep", "Slow Chirp" }, Search("the saws", 1).OrderBy(n => n));
        }

        [Fact]
        public void NoMatchEndsWithNoResultsAndSaysSo()
        {
            Assert.Empty(Search("zzzz"));
            Assert.Equal(Lang.Get("SearchNoResult"), Status);
        }

        [Fact]
        public void EmptyKeywordGetsThePageMessage()
        {
            // Two spaces count as an empty keyword; if no search starts, WaitForResults returns on
            // its first poll.
            Search("  ");
            Assert.Equal(Lang.Get("SearchKeywordEmpty"), Status);
        }

        [Fact]
        public void PlayingAResultReachesThePlayer()
        {
            Search("phase lock");
            TrackItem track = SelectRow(0);

            // The click runs synchronously inside Ui.Run, so PlayingTrackItem is expected to be
            // set when the next line reads it.
            Ui.Run(() => Ui.Click(Ui.Field<RoundButton2>(page, "btnPlay")));

            Assert.Same(track, PlayerProcessor.PlayingTrackItem);
            // Playback is shown by a player URL containing /media/t03, polled for up to 30 s; the
            // track itself keeps its watch-page URL.
            Ui.WaitFor(() => Player.Urls != null && Player.Urls.Any(u => u.Contains("/media/t03")) ? "played" : null, 30000);
            Assert.Equal("http://video.example/watch?v=t03", track.URL);
            // Stopping leaves the player idle for later tests that share the program.
            PlayerProcessor.Stop();
        }

        [Fact]
        public void DownloadingResultsAddsThemToTheDownloadList()
        {
            Search("odd harmonics");
            TrackItem track = SelectRow(0);

            Ui.Run(() => Ui.Click(Ui.Field<RoundButton2>(page, "btnDownload")));

            // The download list is searched by the track's GUID as related object; Single throws
            // unless exactly one track was added.
            var added = DownloadProcessor.DownloadingList.GetTracksByRelatedObjID(track.GUID).Cast<Data.DownTrack>().Single();
            // The title and artist of the search result are expected as the download's ID3 tags.
            Assert.Equal("Odd Harmonics", added.ID3Title);
            Assert.Equal("The Squares", added.ID3Artist);
        }
    }
}
