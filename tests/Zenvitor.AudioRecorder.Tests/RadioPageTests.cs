/*
 * The Radio page (RadioContent), shown as the main form shows it, lists the genres,
 * languages and countries of part 004, searches the stand-in station directory and plays a station
 * through PlayerProcessor.
 */
using System.Linq;
using System.Windows.Forms;
using Xunit;
using Zenvitor.AudioPlayer;
using Zenvitor.AudioRecorder.Controls;
using Zenvitor.AudioRecorder.Processors;
using Zenvitor.CommUtilities;
using Zenvitor.Radio;

namespace Zenvitor.AudioRecorder.Tests
{
    /// <summary>
    /// Each test takes the Radio page from the constructor, which starts the UI helper, switches
    /// the main form to radio content and reads the page from its private field. The Search helper
    /// sets the keyword box and the three drop-downs and clicks Search on the UI thread. It then
    /// waits on the test thread until IsSearching clears and reads the station names from the grid.
    /// Tests compare those names, the status label and, in one case, what the player receives after
    /// Play. Tests in the xUnit "app" collection run one at a time, not in parallel.
    /// </summary>
    [Collection("app")]
    public class RadioPageTests
    {
        private readonly RadioContent page;

        /// <summary>
        /// The content switch and the field lookup both run inside Ui.Run, so every test begins on
        /// the Radio page of AudioRecorderForm.Instance.
        /// </summary>
        public RadioPageTests()
        {
            Ui.Start();
            page = Ui.Run(() =>
            {
                AudioRecorderForm.ShowContent(ContentType.Radio);
                return Ui.Field<RadioContent>(AudioRecorderForm.Instance, "contentRadio");
            });
        }

        /// <summary>
        /// Looked up afresh on each access and not marshalled, so callers touch it only inside
        /// Ui.Run.
        /// </summary>
        private DataGridView Stations
        {
            get { return Ui.Field<DataGridView>(page, "dgvStations"); }
        }

        /// <summary>
        /// Unlike Stations, this reads the label through Ui.Run itself, so tests can call it
        /// straight from the test thread.
        /// </summary>
        private string Status
        {
            get { return Ui.Run(() => Ui.Field<Label>(page, "lblStatus").Text); }
        }

        private static void Choose(RoundDropDownList list, string item)
        {
            // A null item picks index 0, the first entry. A name that isn't listed gives IndexOf
            // -1, which clears the selection. For example, Search("", null, "German") sets genre
            // and country to index 0.
            list.ComboBox.SelectedIndex = item == null ? 0 : list.ComboBox.Items.IndexOf(item);
        }

        /// <summary>Fills in the search, clicks Search and waits for the stations' names.</summary>
        private string[] Search(string keyword, string genre = null, string language = null, string country = null)
        {
            // All field changes and the click run in one Ui.Run, so the search starts with every
            // field already set.
            Ui.Run(() =>
            {
                Ui.Field<RoundTextBox>(page, "txtKeyword").Text = keyword;
                Choose(Ui.Field<RoundDropDownList>(page, "cboGenre"), genre);
                Choose(Ui.Field<RoundDropDownList>(page, "cboLanguage"), language);
                Choose(Ui.Field<RoundDropDownList>(page, "cboCountry"), country);
                Ui.Click(Ui.Field<RoundButton2>(page, "btnSearch"));
            });
            // WaitFor polls until the lambda returns non-null, so returning "done" once
            // IsSearching is false ends the wait; 30000 is the limit passed to it.
            Ui.WaitFor(() => page.IsSearching ? null : "done", 30000);
            // Rows are read in grid order, so each expected array in the tests also fixes the
            // order in which the page lists results.
            return Ui.Run(() => Stations.Rows.Cast<DataGridViewRow>().Select(r => (string)r.Cells["colName"].Value).ToArray());
        }

        [Fact]
        public void TheListsLoad()
        {
            Ui.Run(() =>
            {
                Assert.Contains("Jazz", Ui.Field<RoundDropDownList>(page, "cboGenre").ComboBox.Items.Cast<string>());
                Assert.Contains("German", Ui.Field<RoundDropDownList>(page, "cboLanguage").ComboBox.Items.Cast<string>());
                Assert.Contains("Japan", Ui.Field<RoundDropDownList>(page, "cboCountry").ComboBox.Items.Cast<string>());
            });
        }

        [Fact]
        public void GenreSearchListsItsStationsWithLogos()
        {
            // An empty keyword with the Jazz genre gives exactly these two stations, in this
            // order.
            Assert.Equal(new[] { "Jazz & Blues (Late)", "Tokyo Night Jazz" }, Search("", "Jazz"));

            // The status is the localized RadioResultCount format filled with the number of rows,
            // 2 here.
            Assert.Equal(string.Format(Lang.Get("RadioResultCount"), 2), Status);
            Ui.Run(() =>
            {
                foreach (DataGridViewRow row in Stations.Rows)
                {
                    // Every logo cell must hold an Image that is 48 wide.
                    Assert.Equal(48, ((System.Drawing.Image)row.Cells["colLogo"].Value).Width);
                }
                // Row 1, Tokyo Night Jazz, shows where it is from as a city and a country code.
                Assert.Equal("Tokyo, JP", Stations.Rows[1].Cells["colFrom"].Value);
            });
        }

        [Fact]
        public void NameSearchGivesThatStation()
        {
            // Lower-case "maple" finds "Maple News", so the keyword match ignores case.
            Assert.Equal(new[] { "Maple News" }, Search("maple"));
        }

        [Fact]
        public void LanguageAndCountryNarrowTheSearch()
        {
            // Only the language filter is set; genre and country stay at index 0.
            Assert.Equal(new[] { "Klassik Welle" }, Search("", null, "German"));
            // Genre and country together leave one of the two Jazz stations.
            Assert.Equal(new[] { "Tokyo Night Jazz" }, Search("", "Jazz", null, "Japan"));
        }

        [Fact]
        public void PlayingAStationReachesThePlayerWithItsStream()
        {
            // This leaves Maple News as row 0; the row's Tag holds the StationInfo the grid shows
            // for it.
            Search("maple");
            StationInfo station = Ui.Run(() =>
            {
                Stations.CurrentCell = Stations.Rows[0].Cells["colName"];
                Ui.Click(Ui.Field<RoundButton2>(page, "btnPlay"));
                return (StationInfo)Stations.Rows[0].Tag;
            });

            // Same, not Equal: PlayerProcessor keeps the very object taken from the row.
            Assert.Same(station, PlayerProcessor.PlayingStation);
            // The expected stream is the directory URL with listen?id=s06 and an empty culture.
            string stream = Zenvitor.Radio.Config.StationDirectoryUrl + "listen?id=s06&culture=";
            // The player gets its URLs after the click returns, so the test polls Player.Urls
            // instead of checking once.
            Ui.WaitFor(() => Player.Urls != null && Player.Urls.Contains(stream) ? "played" : null);
            // Stopped so that later tests in the collection do not start with a station playing.
            PlayerProcessor.Stop();
        }

        [Fact]
        public void NoMatchGivesNoneAndSaysSo()
        {
            // A keyword matching nothing leaves the grid empty and shows RadioNoResult instead of
            // a count.
            Assert.Empty(Search("zzzz"));
            Assert.Equal(Lang.Get("RadioNoResult"), Status);
        }

        [Fact]
        public void EmptySearchGetsThePageMessage()
        {
            // A keyword of a single space counts as empty, so the page shows RadioSearchEmpty.
            Search(" ");
            Assert.Equal(Lang.Get("RadioSearchEmpty"), Status);
        }
    }
}
