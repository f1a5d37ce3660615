/*
 * The start path creates the main window and every page, the navigation shows each page,
 * and the settings are saved and read back.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using Xunit;
using Zenvitor.AudioRecorder.Controls;

namespace Zenvitor.AudioRecorder.Tests
{
    [Collection("app")]
    public class AppStartTests
    {
        /// <summary>
        /// Maps each page type to the name of the main form's field that holds that page, so the
        /// tests can reach each page through Ui.Field.
        /// </summary>
        private static readonly Dictionary<ContentType, string> pages = new Dictionary<ContentType, string>
        {
            { ContentType.Index, "contentIndex" },
            { ContentType.Library, "contentLib" },
            { ContentType.Search, "contentSearch" },
            { ContentType.Download, "contentDownload" },
            { ContentType.Radio, "contentRadio" },
            { ContentType.AudioText, "contentAudioText" },
        };

        public AppStartTests()
        {
            // xUnit builds a new instance for each test, so Ui.Start runs before every test in
            // this class.
            Ui.Start();
        }

        [Fact]
        public void StartCreatesTheMainWindowAndEveryPage()
        {
            Ui.Run(() =>
            {
                var form = AudioRecorderForm.Instance;
                Assert.True(form.Visible);
                Assert.Equal(App.Name, form.Text);
                foreach (string name in pages.Values)
                {
                    var page = Ui.Field<BaseContent>(form, name);
                    Assert.NotNull(page);
                    Assert.Same(form, page.FindForm());
                }
                // Single throws unless exactly one page is visible, so this also checks that the
                // Index page is the only page shown at start.
                Assert.Equal(ContentType.Index, pages.Keys.Single(k => Ui.Field<BaseContent>(form, pages[k]).Visible));
            });
        }

        [Fact]
        public void NavigationShowsEachPage()
        {
            Ui.Run(() =>
            {
                var form = AudioRecorderForm.Instance;
                foreach (var pair in pages)
                {
                    // Navigation items are named "ni" plus the page type, except Index, whose item
                    // is "niRecord"; for example, ContentType.Library gives "niLibrary".
                    string item = "ni" + (pair.Key == ContentType.Index ? "Record" : pair.Key.ToString());
                    var nav = Ui.Field<NavigationItem>(form, item);
                    Ui.Click(nav);
                    Assert.True(nav.IsChecked, item);
                    // After each click, the visible pages must be exactly the clicked page and no
                    // other.
                    Assert.Equal(new[] { pair.Value }, pages.Values.Where(n => Ui.Field<BaseContent>(form, n).Visible).ToArray());
                    // The player panel is expected to be hidden only while the Index page is
                    // shown.
                    Assert.Equal(pair.Key != ContentType.Index, Ui.Field<PanelEx>(form, "pnlPlayer").Visible);
                }
                // The audio/text tab names the only page it holds, text to audio.
                Assert.Equal(Zenvitor.CommUtilities.Lang.Get("TextToAudio"), Ui.Field<NavigationItem>(form, "niAudioText").CustomText);
                // Goes back to the Index page, so later tests in the shared collection start where
                // StartCreatesTheMainWindowAndEveryPage expects.
                AudioRecorderForm.ShowContent(ContentType.Index);
            });
        }

        [Fact]
        public void SettingsAreSavedAndReadBack()
        {
            int old = AppConfig.DownMaxCountSimultaneous;
            AppConfig.DownMaxCountSimultaneous = old + 2;
            AppConfig.RecAudioFormat = "WAV";
            AppConfig.SaveConfigs();
            // The saved file must hold a key=value line with the new count; for example, an old
            // count of 3 gives "DownMaxCountSimultaneous=5".
            Assert.Contains("DownMaxCountSimultaneous=" + (old + 2), File.ReadAllLines(AppConfig.ConfigFile));

            // The next start reads the file afresh.
            typeof(AppConfig).GetField("values", BindingFlags.Static | BindingFlags.NonPublic).SetValue(null, null);
            // With the private static "values" field set to null just before, these reads are
            // expected to return the values that were written to the file.
            Assert.Equal(old + 2, AppConfig.DownMaxCountSimultaneous);
            Assert.Equal("WAV", AppConfig.RecAudioFormat);
            // Puts the count back and sets the format to MP3 in memory.
            AppConfig.DownMaxCountSimultaneous = old;
            AppConfig.RecAudioFormat = "MP3";
        }
    }
}
