/*
 * The Library page (LibraryContent) over part 002's playlists and Track: make a playlist,
 * add files and see their durations, rename a track, remove one from the list or to the recycle
 * bin, rename and delete a playlist, play a track and walk the list with previous and next, open
 * its folder, edit its tags, the naming dialog's own message for a blank name, and a recording that
 * lands in the recorded playlist.
 */
using System;
using System.IO;
using System.Linq;
using System.Threading;
using System.Windows.Forms;
using Xunit;
using Zenvitor.AudioLibrary;
using Zenvitor.AudioPlayer;
using Zenvitor.AudioRecorder.Controls;
using Zenvitor.AudioRecorder.Data;
using Zenvitor.AudioRecorder.Forms;
using Zenvitor.AudioRecorder.Processors;
using Zenvitor.RecordAudio;

namespace Zenvitor.AudioRecorder.Tests
{
    /// <summary>
    /// Runs in the "app" collection with the other tests that drive the main form and the shared
    /// player.
    /// </summary>
    [Collection("app")]
    public class LibraryTests : IDisposable
    {
        private readonly LibraryContent page;
        private readonly string folder;
        /// <summary>
        /// Six hex digits of a new GUID make each instance's playlist name unique, for example
        /// "List 3f9a1c", so tests do not see one another's lists.
        /// </summary>
        private readonly string playlist = "List " + Guid.NewGuid().ToString("N").Substring(0, 6);

        public LibraryTests()
        {
            Ui.Start();
            page = Ui.Run(() =>
            {
                AudioRecorderForm.ShowContent(ContentType.Library);
                return Ui.Field<LibraryContent>(AudioRecorderForm.Instance, "contentLib");
            });
            // Each test gets its own folder under Ui.Root, so the copies named two.mp3 and
            // three.wav never clash.
            folder = Path.Combine(Ui.Root, "lib-" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(folder);
        }

        public void Dispose()
        {
            // Stops the player, so a track started in one test does not keep playing into the
            // next.
            Ui.Run(() => PlayerProcessor.Stop());
        }

        /// <summary>
        /// File.Copy is called without overwrite, so it throws if the name is already in the
        /// folder.
        /// </summary>
        private string Copy(string source, string name)
        {
            string file = Path.Combine(folder, name);
            File.Copy(source, file);
            return file;
        }

        /// <summary>A playlist of this test holding a 2 s mp3 and a 3 s wav (or longer ones).</summary>
        private void MakePlaylistOfTwo(int longer = 0)
        {
            // The tone lengths are 2 and 3 s plus longer, while the copies always keep the names
            // two.mp3 and three.wav. For example, longer = 30 gives 32 s and 33 s, and longer = -1
            // gives 1 s and 2 s.
            string mp3 = Copy(PlaybackTests.Tone("two" + longer + ".mp3", 2 + longer), "two.mp3");
            string wav = Copy(PlaybackTests.Tone("three" + longer + ".wav", 3 + longer), "three.wav");
            Assert.True(Ui.Run(() => page.CreatePlaylist(playlist)));
            // The text path is passed in the same call, to check that an unsupported entry is left
            // out while the call still reports an addition.
            Assert.True(Ui.Run(() => page.AddFiles(new[] { mp3, wav, Path.Combine(folder, "notes.txt") })));
        }

        private string[] Rows()
        {
            // Joins each row's first three cell values with "|", for example "two.mp3|00:00:02|"
            // followed by the third cell's value.
            return Ui.Run(() => Ui.Field<DataGridView>(page, "gridTracks").Rows.Cast<DataGridViewRow>()
                .Select(r => string.Join("|", r.Cells.Cast<DataGridViewCell>().Take(3).Select(c => c.Value))).ToArray());
        }

        private string[] Playlists()
        {
            // Playlist entries as shown, each being the name followed by " (count)".
            return Ui.Run(() => Ui.Field<ListBox>(page, "lstPlaylists").Items.Cast<string>().ToArray());
        }

        /// <summary>
        /// Sets the current cell as well as the selection. The play test later reads the grid's
        /// CurrentRow.
        /// </summary>
        private void Select(int row)
        {
            Ui.Run(() =>
            {
                var grid = Ui.Field<DataGridView>(page, "gridTracks");
                grid.ClearSelection();
                grid.CurrentCell = grid.Rows[row].Cells[0];
                grid.Rows[row].Selected = true;
            });
        }

        [Fact]
        public void MakeAPlaylistAddTwoFilesAndSeeTheirDurations()
        {
            MakePlaylistOfTwo();
            // The recorded playlist's text before its last " (" must be the localized
            // recorded-playlist name, and it is listed first.
            Assert.Equal(PlaybackTests.Lang("LibraryRecordedPlaylist"), Playlists()[0].Substring(0, Playlists()[0].LastIndexOf(" (")));
            Assert.Contains(playlist + " (2)", Playlists());
            Assert.Equal(playlist, Ui.Run(() => page.SelectedPlaylist));
            // The text file is not of the library's formats and is left out.
            Assert.Equal(new[] { "two.mp3|00:00:02|", "three.wav|00:00:03|" }, Rows().Select(r => r.Substring(0, r.LastIndexOf('|') + 1)));
            Assert.Equal(2, Library.GetFilesFromPlaylist(playlist).Length);
            // Adding a file the list holds already adds nothing.
            Assert.False(Ui.Run(() => page.AddFiles(new[] { Path.Combine(folder, "two.mp3") })));
        }

        [Fact]
        public void RenameATrackOnDiskAndInThePlaylist()
        {
            MakePlaylistOfTwo();
            Select(0);
            bool exists = false;
            // The result tells whether the rename happened. The ref flag reports whether the new
            // name was taken.
            Assert.True(Ui.Run(() => page.RenameSelectedTrack("renamed.mp3", ref exists)));
            Assert.True(File.Exists(Path.Combine(folder, "renamed.mp3")));
            Assert.False(File.Exists(Path.Combine(folder, "two.mp3")));
            Assert.StartsWith("renamed.mp3|", Rows()[0]);
            Assert.Contains(Path.Combine(folder, "renamed.mp3"), Library.GetFilesFromPlaylist(playlist).Select(i => i.FileName));

            // A name that is taken leaves both files as they are.
            Select(0);
            // Renaming to the name of the other file in the folder fails, and the flag is set.
            Assert.False(Ui.Run(() => page.RenameSelectedTrack("three.wav", ref exists)));
            Assert.True(exists);
            Assert.True(File.Exists(Path.Combine(folder, "renamed.mp3")));
        }

        [Fact]
        public void RemoveFromTheListKeepsTheFileTheRecycleBinTakesIt()
        {
            MakePlaylistOfTwo();
            Select(0);
            Assert.True(Ui.Run(() => page.RemoveSelectedTracks(false)));
            Assert.Equal(new[] { "three.wav" }, Rows().Select(r => r.Split('|')[0]));
            Assert.Contains(playlist + " (1)", Playlists());
            Assert.True(File.Exists(Path.Combine(folder, "two.mp3")));

            Select(0);
            Assert.True(Ui.Run(() => page.RemoveSelectedTracks(true)));
            Assert.Empty(Rows());
            Assert.False(File.Exists(Path.Combine(folder, "three.wav")));
            // The trash is read from XDG_DATA_HOME/Trash/files. Only the name's start is checked.
            string trash = Path.Combine(Environment.GetEnvironmentVariable("XDG_DATA_HOME"), "Trash", "files");
            Assert.Contains(Directory.GetFiles(trash), f => Path.GetFileName(f).StartsWith("three"));
        }

        [Fact]
        public void RenameAndDeleteAPlaylistButNotTheRecordedOne()
        {
            MakePlaylistOfTwo();
            string error = "";
            Assert.True(Ui.Run(() => page.RenamePlaylist(playlist + " b", ref error)));
            Assert.Contains(playlist + " b (2)", Playlists());
            // The new name begins with the old one plus " b". Checking for the old name plus " ("
            // tells the old entry apart from the renamed one.
            Assert.DoesNotContain(Playlists(), p => p.StartsWith(playlist + " ("));
            Assert.Equal(2, Rows().Length);

            Assert.True(Ui.Run(() => page.DeletePlaylist(ref error)));
            // After deleting, no entry starts with the playlist's name, while the track file on
            // disk stays.
            Assert.DoesNotContain(Playlists(), p => p.StartsWith(playlist));
            Assert.True(File.Exists(Path.Combine(folder, "two.mp3")));
            // The first list, the recorded one, is selected now and can't be renamed or deleted.
            Assert.Equal(Zenvitor.AudioLibrary.Config.RecordedPlaylistName, Ui.Run(() => page.SelectedPlaylist));
            Assert.False(Ui.Run(() => Ui.Field<RoundButton2>(page, "btnRenamePlaylist").Enabled));
            Assert.False(Ui.Run(() => Ui.Field<RoundButton2>(page, "btnDeletePlaylist").Enabled));
        }

        [Fact]
        public void BlankPlaylistNameGetsTheNamingFormsMessage()
        {
            // Posted, because the naming dialog is shown modally from the click.
            Ui.Post(() => Ui.Click(Ui.Field<RoundButton2>(page, "btnNewPlaylist")));
            var dialog = Ui.WaitForForm<PlaylistNamingForm>();
            var ok = Ui.Field<RoundButton2>(dialog, "btnOK");
            // OK starts disabled. Blank text enables it, and clicking then gives the empty-name
            // message while the dialog stays open.
            Assert.False(Ui.Run(() => ok.Enabled));
            Ui.Run(() => Ui.Field<TextBox>(dialog, "txtName").Text = "   ");
            Ui.Post(() => Ui.Click(ok));
            var box = Ui.WaitForForm<MessageBoxForm>();
            Assert.Equal(PlaybackTests.Lang("PlaylistNameEmpty"), Ui.Run(() => Ui.Field<Label>(box, "lblMessage").Text));
            Ui.Run(() => box.Close());
            Ui.WaitClosed<MessageBoxForm>();
            Assert.True(Ui.Run(() => dialog.Visible));
            Ui.Run(() => Ui.Click(Ui.Field<RoundButton2>(dialog, "btnCancel")));
            Ui.WaitClosed<PlaylistNamingForm>();
            // After cancelling, exactly one playlist still has the recorded playlist's name.
            Assert.Equal(1, Library.GetPlaylists().Count(p => p.Key == Zenvitor.AudioLibrary.Config.RecordedPlaylistName));
        }

        [Fact]
        public void PlayATrackAndWalkTheListWithNextAndBack()
        {
            // Long enough not to end while the list is walked.
            MakePlaylistOfTwo(30);
            // The player bar on the main form holds the next and previous buttons used below.
            var bar = Ui.Field<PlayerControl>(AudioRecorderForm.Instance, "playerCtrl");
            Select(0);
            Ui.Run(() => Ui.Click(Ui.Field<RoundButton2>(page, "btnPlay")));
            Ui.WaitFor(() => Player.Status == enumPlayerState.STATE_PLAYING ? "playing" : null);
            Assert.Equal(Path.Combine(folder, "two.mp3"), PlayerProcessor.PlayingTrack.FullPath);
            var next = Ui.Field<RoundButton2>(bar, "btnNext");
            Ui.WaitFor(() => next.Enabled ? "enabled" : null);
            Ui.Run(() => Ui.Click(next));
            Ui.WaitFor(() => PlayerProcessor.PlayingTrack != null && PlayerProcessor.PlayingTrack.FileName == "three.wav" ? "next" : null);
            // The bar shows the file name without its extension.
            Ui.WaitFor(() => Ui.Field<Label>(bar, "lblName").Text == "three" ? "shown" : null);
            // On the last track of the list, Next is disabled.
            Ui.WaitFor(() => !next.Enabled ? "last" : null);
            Assert.True(Ui.Run(() => Ui.Field<RoundButton2>(bar, "btnPrevious").Enabled));
            // The grid's current row follows the player to row 1.
            Assert.Equal(1, Ui.Run(() => Ui.Field<DataGridView>(page, "gridTracks").CurrentRow.Index));
            Ui.Run(() => Ui.Click(Ui.Field<RoundButton2>(bar, "btnPrevious")));
            Ui.WaitFor(() => PlayerProcessor.PlayingTrack != null && PlayerProcessor.PlayingTrack.FileName == "two.mp3" ? "previous" : null);
            Ui.WaitFor(() => Player.Status == enumPlayerState.STATE_PLAYING ? "playing" : null);
        }

        /// <summary>Picks the mode in the player bar's play-mode popup.</summary>
        private static void ChoosePlayMode(PlayMode mode)
        {
            var bar = Ui.Field<PlayerControl>(AudioRecorderForm.Instance, "playerCtrl");
            Ui.Run(() => Ui.Click(Ui.Field<RoundButton2>(bar, "btnPlayMode")));
            var popup = Ui.WaitForForm<PlayingModeForm>();
            // The radio buttons sit one level down, inside the popup's child controls. They are
            // matched by the localized text "PlayMode" plus the mode's name.
            Ui.Run(() => popup.Controls.Cast<Control>().SelectMany(c => c.Controls.Cast<Control>()).OfType<RadioButton>()
                .Single(r => r.Text == PlaybackTests.Lang("PlayMode" + mode)).PerformClick());
            Ui.WaitClosed<PlayingModeForm>();
            // Choosing a mode writes "PlayMode=" and the mode's number as a line of the config
            // file.
            Assert.Contains("PlayMode=" + (int)mode, File.ReadAllLines(AppConfig.ConfigFile));
        }

        private string Playing()
        {
            // Gives the playing file's name only while the player is in the playing state, and
            // null otherwise.
            return PlayerProcessor.PlayingTrack != null && Player.Status == enumPlayerState.STATE_PLAYING ? PlayerProcessor.PlayingTrack.FileName : null;
        }

        [Fact]
        public void PlayModesDecideWhatPlaysAfterATrackEnds()
        {
            // The rows become two.mp3 (1 s), three.wav (2 s) and then one.mp3 (1 s), so each step
            // below finishes within its 8-second waits.
            MakePlaylistOfTwo(-1);
            Assert.True(Ui.Run(() => page.AddFiles(new[] { Copy(PlaybackTests.Tone("one.mp3", 1), "one.mp3") })));
            int started = 0;
            // Counts every change into the playing state, including a replay of the same track.
            Player.onPlayStateChangedEventHandler count = (state, code, text) => started += state == enumPlayerState.STATE_PLAYING ? 1 : 0;
            Player.onPlayStateChanged += count;
            try
            {
                ChoosePlayMode(PlayMode.InOrder);
                // Starting at row 1 in order plays one.mp3 next, then stops, because row 2 is the
                // last.
                Select(1);
                Ui.Run(() => Ui.Click(Ui.Field<RoundButton2>(page, "btnPlay")));
                Ui.WaitFor(() => Playing() == "one.mp3" ? "next" : null, 8000);
                Ui.WaitFor(() => PlayerProcessor.PlayingTrack == null ? "stopped after the last" : null, 8000);

                ChoosePlayMode(PlayMode.RepeatAll);
                // Starting at the last row with repeat-all wraps round to the first row, two.mp3.
                Select(2);
                Ui.Run(() => Ui.Click(Ui.Field<RoundButton2>(page, "btnPlay")));
                Ui.WaitFor(() => Playing() == "two.mp3" ? "first after the last" : null, 8000);

                ChoosePlayMode(PlayMode.RepeatOne);
                // Whatever is playing now has to start again at least once under repeat-one.
                string same = Ui.WaitFor(() => Playing(), 8000);
                started = 0;
                Ui.WaitFor(() => started >= 1 && Playing() == same ? "again" : null, 8000);

                ChoosePlayMode(PlayMode.Shuffle);
                // Shuffle must move to a file other than the repeated one within 8 s.
                Ui.WaitFor(() => Playing() != null && Playing() != same ? "another" : null, 8000);
            }
            finally
            {
                Player.onPlayStateChanged -= count;
                // Puts the play mode back, so later tests start in order.
                AppConfig.PlayMode = PlayMode.InOrder;
            }
        }

        [Fact]
        public void OpenFolderShowsTheTracksFolder()
        {
            MakePlaylistOfTwo();
            // The Explorer stand-in (stubs/explorer) hands the folder to xdg-open.
            var dir = new DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory);
            // Walks up parent directories from the test binaries until one holds stubs/explorer.
            while (!Directory.Exists(Path.Combine(dir.FullName, "stubs", "explorer")))
            {
                dir = dir.Parent;
            }
            string path = Environment.GetEnvironmentVariable("PATH");
            // Adds that folder to PATH only once, however many times the test runs in a process.
            if (!path.Contains("stubs/explorer"))
            {
                Environment.SetEnvironmentVariable("PATH", path + ":" + Path.Combine(dir.FullName, "stubs", "explorer"));
            }
            Select(1);
            Ui.Run(() => Ui.Click(Ui.Field<RoundButton2>(page, "btnOpenFolder")));
            // Row 1 is three.wav, whose folder is the test folder.
            Ui.WaitFor(() => Ui.Opened().Contains(folder) ? "opened" : null);
        }

        [Fact]
        public void EditTagsOfATrack()
        {
            MakePlaylistOfTwo();
            Select(0);
            Ui.Post(() => Ui.Click(Ui.Field<RoundButton2>(page, "btnEditTags")));
            var dialog = Ui.WaitForForm<ID3EditForm>();
            // The editor opens on the selected track's file.
            Assert.Equal(Path.Combine(folder, "two.mp3"), Ui.Run(() => dialog.TrackFile.FullPath));
            Ui.Run(() => dialog.Close());
            Ui.WaitClosed<ID3EditForm>();
        }

        [Fact]
        public void ARecordingLandsInTheRecordedPlaylist()
        {
            // Recordings are written to this test's empty folder, so the recording is the only
            // file there.
            AppConfig.RecOutputDir = folder;
            Environment.SetEnvironmentVariable("ZENVITOR_CAPTURE", "tone");
            try
            {
                Assert.True(Ui.Run(() => RecordProcessor.Start(new Recording.Record() { FileFormat = AppConfig.RecAudioFormat })));
                // About 1.2 s of recording before it is stopped.
                Thread.Sleep(1200);
                Ui.Run(() => RecordProcessor.Stop());
                Ui.WaitFor(() => !RecordProcessor.IsRecording && Rec.Status != enumRecState.Rec ? "stopped" : null);
                // Single needs exactly one file in the folder.
                string file = Directory.GetFiles(folder).Single();
                // Waits until the file is in the list GetFilesFromPlaylist returns when called
                // with no name.
                Ui.WaitFor(() => Library.GetFilesFromPlaylist().Any(i => i.FileName == file) ? "added" : null);

                // The page shows it when it is shown again.
                Ui.Run(() => AudioRecorderForm.ShowContent(ContentType.Index));
                Ui.Run(() => AudioRecorderForm.ShowContent(ContentType.Library));
                Ui.Run(() => Ui.Field<ListBox>(page, "lstPlaylists").SelectedIndex = 0);
                Assert.Equal(Zenvitor.AudioLibrary.Config.RecordedPlaylistName, Ui.Run(() => page.SelectedPlaylist));
                Assert.Contains(Ui.Run(() => page.Tracks), t => t.FullPath == file);
            }
            finally
            {
                // Restores the default output folder and clears the capture variable, even if an
                // assert failed.
                AppConfig.RecOutputDir = FileDirectoryProcessor.DefaultRecordingOutputDir;
                Environment.SetEnvironmentVariable("ZENVITOR_CAPTURE", null);
            }
        }
    }
}
