/*
 * Playback through the player bar (PlayerControl), PlayerProcessor and part 008's Player
 * over the device stand-ins (a clock over the length ffprobe reads): a browsed file plays with its
 * time moving, pauses, resumes and stops; a track ends by itself; a missing file gives the player's
 * error; a seek, also while paused; volume and the play-mode popup; then 008's rules (supported
 * formats, the error branch, a file URI, the fallback through a list of addresses, a replay while
 * Windows Media Player still reports the earlier stop).
 */
using System;
using System.IO;
using System.Linq;
using System.Threading;
using System.Windows.Forms;
using Xunit;
using Zenvitor.AudioPlayer;
using Zenvitor.AudioRecorder.Controls;
using Zenvitor.AudioRecorder.Data;
using Zenvitor.AudioRecorder.Forms;
using Zenvitor.AudioRecorder.Processors;

namespace Zenvitor.AudioRecorder.Tests
{
    /// <summary>
    /// Plays tones through the player bar of the main window's Library view and through
    /// PlayerProcessor and Player directly, and watches Player.Status and the bar's labels. The
    /// constructor shows the Library content and takes its PlayerControl; Dispose stops playback
    /// and waits until the status is neither playing nor paused, so the next test starts from a
    /// stop. Tone files are made once with ffmpeg under Ui.Root and reused. State and labels change
    /// after the call that caused them, so checks poll with Ui.WaitFor.
    /// </summary>
    [Collection("app")]
    public class PlaybackTests : IDisposable
    {
        private readonly PlayerControl bar;

        public PlaybackTests()
        {
            Ui.Start();
            bar = Ui.Run(() =>
            {
                AudioRecorderForm.ShowContent(ContentType.Library);
                return Ui.Field<PlayerControl>(AudioRecorderForm.Instance, "playerCtrl");
            });
        }

        public void Dispose()
        {
            Ui.Run(() => PlayerProcessor.Stop());
            // Waits until the status is neither playing nor paused, since the stop may not show at
            // once.
            Ui.WaitFor(() => Player.Status == enumPlayerState.STATE_PLAYING || Player.Status == enumPlayerState.STATE_PAUSED ? null : "stopped");
        }

        /// <summary>A tone of the given length, made once per run.</summary>
        public static string Tone(string name, int seconds)
        {
            string file = Path.Combine(Ui.Root, "audio", name);
            // A file already there is kept as it is, even if another length is asked for under the
            // same name.
            if (!File.Exists(file))
            {
                Directory.CreateDirectory(Path.GetDirectoryName(file));
                // Without the Xing frame, so the tag library reads the length right.
                Media.Run("ffmpeg", string.Format("-loglevel error -y -f lavfi -i sine=duration={0} {1} \"{2}\"", seconds, file.EndsWith(".mp3") ? "-write_xing 0" : "", file));
            }
            return file;
        }

        private string Text(string label)
        {
            // Labels are read on the UI thread through Run.
            return Ui.Run(() => Ui.Field<Label>(bar, label).Text);
        }

        private RoundButton2 Button(string name)
        {
            return Ui.Field<RoundButton2>(bar, name);
        }

        /// <summary>Picks the file in the open dialog that the click brings up (Mono's file dialog).</summary>
        public static void PickInFileDialog(Action click, string file)
        {
            Ui.Post(click);
            // The file dialog is the visible form whose type is in the System.Windows.Forms
            // namespace, which sets it apart from the program's own forms.
            var dialog = Ui.WaitFor(() => Application.OpenForms.Cast<Form>().FirstOrDefault(f => f.Visible && f.GetType().Namespace == "System.Windows.Forms"));
            Ui.Run(() =>
            {
                var controls = All(dialog);
                // The file name box is the only combo that takes typed text (DropDown style).
                var name = controls.OfType<ComboBox>().Single(c => c.DropDownStyle == ComboBoxStyle.DropDown);
                name.Text = file;
                // The first button whose text contains "Open" confirms the pick.
                controls.OfType<Button>().First(b => b.Text.Contains("Open")).PerformClick();
            });
            // Waits until the dialog is hidden, so the picked file has been handed back.
            Ui.WaitFor(() => dialog.Visible ? null : "closed");
        }

        private static Control[] All(Control parent)
        {
            // Flattens all descendants depth-first, each parent before its children, because the
            // dialogs nest their controls in panels.
            return parent.Controls.Cast<Control>().SelectMany(c => new[] { c }.Concat(All(c))).ToArray();
        }

        [Fact]
        public void BrowsedFilePlaysWithItsTimeMovingPausesResumesAndStops()
        {
            string file = Tone("browse.mp3", 30);
            PickInFileDialog(() => Ui.Click(Button("btnBrowse")), file);
            Ui.WaitFor(() => Player.Status == enumPlayerState.STATE_PLAYING ? "playing" : null);
            Assert.Equal("browse", Text("lblName"));
            // The label reads elapsed / total in mm:ss; "00:02 / 00:30" on a 30-second tone shows
            // that the time moves.
            Ui.WaitFor(() => Text("lblTime") == "00:02 / 00:30" ? "moved" : null);

            // btnPlay toggles: while playing it pauses, while paused it resumes.
            Ui.Run(() => Ui.Click(Button("btnPlay")));
            Ui.WaitFor(() => Player.Status == enumPlayerState.STATE_PAUSED ? "paused" : null);
            string paused = Text("lblTime");
            // After 1.5 seconds paused the time must not have moved, and the button offers Play
            // again.
            Thread.Sleep(1500);
            Assert.Equal(paused, Text("lblTime"));
            Assert.Equal(Lang("Play"), Ui.Run(() => Button("btnPlay").CustomText));

            Ui.Run(() => Ui.Click(Button("btnPlay")));
            Ui.WaitFor(() => Text("lblTime") != paused && Player.Status == enumPlayerState.STATE_PLAYING ? "resumed" : null);

            Ui.Run(() => Ui.Click(Button("btnStop")));
            // Stop resets the time to "00:00 / 00:00", and the name is cleared after it.
            Ui.WaitFor(() => Player.Status == enumPlayerState.STATE_STOPPED && Text("lblTime") == "00:00 / 00:00" ? "stopped" : null);
            Ui.WaitFor(() => Text("lblName") == "" ? "cleared" : null);
        }

        [Fact]
        public void TrackEndsByItselfAndTheStateReturnsToStopped()
        {
            // The same two-second check runs for an mp3 and for a wav.
            foreach (string file in new[] { Tone("end.mp3", 2), Tone("end.wav", 2) })
            {
                Ui.Run(() => PlayerProcessor.Play(new Track(file)));
                Ui.WaitFor(() => Player.Status == enumPlayerState.STATE_PLAYING ? "playing" : null);
                // A longer limit of 8000, since the tone must play to its end.
                Ui.WaitFor(() => Player.Status == enumPlayerState.STATE_STOPPED ? "ended" : null, 8000);
                // At the end no track is playing and the time label is reset.
                Ui.WaitFor(() => PlayerProcessor.PlayingTrack == null && Text("lblTime") == "00:00 / 00:00" ? "stopped" : null);
                Assert.Equal(Lang("Play"), Ui.Run(() => Button("btnPlay").CustomText));
            }
        }

        [Fact]
        public void MissingFileGivesThePlayersError()
        {
            // The mp3 goes to the zPlay engine, the wav to Windows Media Player.
            foreach (string file in new[] { Path.Combine(Ui.Root, "gone.mp3"), Path.Combine(Ui.Root, "gone.wav") })
            {
                Ui.Run(() => PlayerProcessor.Play(new Track(file)));
                // The error shows in the time label as the localized "Error" followed by the
                // player's message.
                Ui.WaitFor(() => Text("lblTime") == Lang("Error") + ": File doesn't exist" ? "error" : null);
                Assert.Equal(enumPlayerState.STATE_ERROR, Player.Status);
                // Half a second later the status is still ERROR and hasn't been reset.
                Thread.Sleep(500);
                Assert.Equal(enumPlayerState.STATE_ERROR, Player.Status);
                // The name shows the file name without its extension.
                Assert.Equal("gone", Text("lblName"));
            }
        }

        [Fact]
        public void VolumeTipSetsThePlayersVolumeAndMute()
        {
            Ui.Run(() => Ui.Click(Button("btnVolume")));
            var tip = Ui.WaitForForm<VerticalVolumeTip>();
            // Setting the tip's value to 40 sets Player.Volume to 40.
            Ui.Run(() => tip.VolumeValue = 40);
            Assert.Equal(40, Player.Volume);
            // btnMute toggles: the first click mutes, the second unmutes.
            Ui.Run(() => Ui.Click(Ui.Field<ImageButton>(tip, "btnMute")));
            Assert.True(Player.Mute);
            Ui.Run(() => Ui.Click(Ui.Field<ImageButton>(tip, "btnMute")));
            Assert.False(Player.Mute);
            // Puts the volume back to 100 for later tests; the second click on btnVolume closes
            // the tip.
            Ui.Run(() => tip.VolumeValue = 100);
            Ui.Run(() => Ui.Click(Button("btnVolume")));
            Ui.WaitClosed<VerticalVolumeTip>();
        }

        [Fact]
        public void PositionBarSeeksWhereItIsClickedAndAPausedPlayStaysPaused()
        {
            var barPosition = Ui.Field<CustomProgressBar>(bar, "barPosition");
            // Control raises MouseClick only from its protected OnMouseClick, called here by
            // reflection at the given x.
            Action<int> clickAt = x => Ui.Run(() => typeof(Control).GetMethod("OnMouseClick", System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.NonPublic)
                .Invoke(barPosition, new object[] { new MouseEventArgs(MouseButtons.Left, 1, x, 1, 0) }));
            // The mp3 goes to the zPlay engine, the wav to Windows Media Player.
            foreach (string file in new[] { Tone("seek.mp3", 40), Tone("seek.wav", 40) })
            {
                Ui.Run(() => PlayerProcessor.Play(new Track(file)));
                Ui.WaitFor(() => Player.Status == enumPlayerState.STATE_PLAYING ? "playing" : null);
                // Half the width of a 40-second track is about 20 seconds, so the time label
                // starts with "00:2".
                clickAt(barPosition.Width / 2);
                Ui.WaitFor(() => Text("lblTime").StartsWith("00:2") ? "seeked" : null);

                Ui.Run(() => Ui.Click(Button("btnPlay")));
                Ui.WaitFor(() => Player.Status == enumPlayerState.STATE_PAUSED ? "paused" : null);
                // A quarter of the width is about 10 seconds. The seek happens while paused, and
                // the status must stay paused.
                clickAt(barPosition.Width / 4);
                Thread.Sleep(500);
                Assert.Equal(enumPlayerState.STATE_PAUSED, Player.Status);
                Ui.Run(() => Ui.Click(Button("btnPlay")));
                // Resuming continues from the seek point, so the time label starts with "00:1".
                Ui.WaitFor(() => Player.Status == enumPlayerState.STATE_PLAYING && Text("lblTime").StartsWith("00:1") ? "resumed there" : null);
            }
        }

        [Fact]
        public void PlayModeButtonOpensThePlayModePopup()
        {
            Ui.Run(() => Ui.Click(Button("btnPlayMode")));
            var popup = Ui.WaitForForm<PlayingModeForm>();
            Assert.Contains(Lang("PlayMode"), Ui.Run(() => All(popup).OfType<Label>().Select(l => l.Text).ToArray()));
            Ui.Run(() => popup.DoClose());
            Ui.WaitClosed<PlayingModeForm>();
        }

        [Fact]
        public void PlayerPlaysTheLibrarysFormatsOnly()
        {
            // The player supports the same formats as the library.
            Assert.Equal(Zenvitor.AudioLibrary.Library.SupportFormats, Player.SupportFormats);
            // Extensions match case-insensitively and only the last dot counts; a name with no
            // extension isn't supported.
            Assert.True(Player.IsSupportedFormat("Song.MP3"));
            Assert.True(Player.IsSupportedFormat(@"/music/a.b.flac"));
            Assert.False(Player.IsSupportedFormat("notes.txt"));
            Assert.False(Player.IsSupportedFormat("README"));
        }

        [Fact]
        public void AnAddressThatIsNoUrlIsTheExceptionError()
        {
            enumPlayerErrorCode code = enumPlayerErrorCode.ERR_NO_ERROR;
            // Keeps the error code of the last ERROR state raised.
            Player.onPlayStateChangedEventHandler handler = (state, errCode, errDesc) =>
            {
                if (state == enumPlayerState.STATE_ERROR)
                {
                    code = errCode;
                }
            };
            Player.onPlayStateChanged += handler;
            try
            {
                // A relative path isn't a URL, so Play fails with ERR_EXCEPTION and an ERROR
                // status; an empty string also returns false.
                Assert.False(Ui.Run(() => Player.Play("relative/song.mp3")));
                Assert.Equal(enumPlayerErrorCode.ERR_EXCEPTION, code);
                Assert.Equal(enumPlayerState.STATE_ERROR, Player.Status);
                Assert.False(Ui.Run(() => Player.Play("")));
            }
            finally
            {
                Player.onPlayStateChanged -= handler;
            }
        }

        [Fact]
        public void AFileUriPlaysWithoutAnError()
        {
            var states = new System.Collections.Generic.List<enumPlayerState>();
            Player.onPlayStateChangedEventHandler handler = (state, errCode, errDesc) => states.Add(state);
            Player.onPlayStateChanged += handler;
            try
            {
                // A file URI built from the tone's absolute path must play and raise no ERROR
                // state.
                Assert.True(Ui.Run(() => Player.Play(new Uri(Tone("uri.mp3", 20)).AbsoluteUri)));
                Ui.WaitFor(() => Player.Status == enumPlayerState.STATE_PLAYING ? "playing" : null);
                Assert.DoesNotContain(enumPlayerState.STATE_ERROR, states);
            }
            finally
            {
                Player.onPlayStateChanged -= handler;
            }
        }

        [Fact]
        public void EachListOfAddressesFallsBackFromItsOwnFirst()
        {
            string gone = Path.Combine(Ui.Root, "gone.wav"), tone = Tone("fallback.wav", 20);
            // Two missing files before an existing one: the list falls back until the tone plays.
            Ui.Run(() => Player.PlayUrls(new[] { gone, gone, tone }));
            Ui.WaitFor(() => Player.Status == enumPlayerState.STATE_PLAYING ? "playing" : null);

            // The next list starts again from its own first address and then falls back to the
            // tone, which PlayingUrl must then show.
            Ui.Run(() => Player.PlayUrls(new[] { gone, tone }));
            Ui.WaitFor(() => Player.Status == enumPlayerState.STATE_PLAYING && Player.PlayingUrl == tone ? "played the second" : null);
        }

        [Fact]
        public void ReplayingAMediaPlayerFileKeepsItAsThePlayingItem()
        {
            var track = new Track(Tone("again.wav", 20));
            Ui.Run(() => PlayerProcessor.Play(track));
            Ui.WaitFor(() => Player.Status == enumPlayerState.STATE_PLAYING ? "playing" : null);
            // Plays the same track while it plays; 1.5 seconds later it still plays and is the
            // same object as the playing track.
            Ui.Run(() => PlayerProcessor.Play(track));
            Thread.Sleep(1500);
            Assert.Equal(enumPlayerState.STATE_PLAYING, Player.Status);
            Assert.Same(track, PlayerProcessor.PlayingTrack);
            Assert.Equal("again", Text("lblName"));
        }

        public static string Lang(string key)
        {
            // The method's name hides the Lang type inside this class, so the type is named in
            // full.
            return Zenvitor.CommUtilities.Lang.Get(key, false);
        }
    }
}
