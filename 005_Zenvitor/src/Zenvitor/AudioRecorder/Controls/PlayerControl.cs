/*
 * The player bar under every page but the record page. Play pauses or resumes the shared Player,
 * or, when nothing is current, plays the last item again (PlayerProcessor.PlayLast), the current
 * item of the page's list (PlayerProcessor.PlayItemHolder) or else a file the user picks
 * (PlayerProcessor.BrowseFile, Play); Browse always picks a file. Stop goes through
 * PlayerProcessor.Stop. Previous and next play the neighbours the list holder names. The bar shows
 * the current item's name, the position and duration the Player reports (or the Player's error)
 * and a position bar: hovering it shows the time there in a PlayingProcessTip, a click seeks. The
 * volume button opens a VerticalVolumeTip that sets Player.Volume and Player.Mute. The play-mode
 * button opens the main window's play-mode popup, placed by PlayModeButtonBounds in that window's
 * client coordinates.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using log4net;
using Zenvitor.AudioPlayer;
using Zenvitor.AudioRecorder.Data;
using Zenvitor.AudioRecorder.Forms;
using Zenvitor.AudioRecorder.Processors;
using Zenvitor.AudioRecorder.Resource;
using Zenvitor.CommUtilities;

namespace Zenvitor.AudioRecorder.Controls
{
    /// <summary>
    /// The control keeps no playback state of its own. It reads the static Player and
    /// PlayerProcessor on each update and listens to their static events. Those events hold
    /// references to it until Dispose removes the handlers.
    /// </summary>
    public class PlayerControl : UserControl
    {
        private static ILog log = LogManager.GetLogger(typeof(PlayerControl));

        private RoundButton2 btnPrevious;
        private RoundButton2 btnPlay;
        private RoundButton2 btnStop;
        private RoundButton2 btnNext;
        private Label lblName;
        private Label lblTime;
        private RoundButton2 btnPlayMode;
        private RoundButton2 btnBrowse;
        private RoundButton2 btnVolume;
        private CustomProgressBar barPosition;
        private VerticalVolumeTip volumeTip;
        private PlayingProcessTip processTip;

        public PlayerControl()
        {
            // InitializeComponent must run first, because every later call writes to the buttons
            // and labels it creates.
            InitializeComponent();
            LoadVisualStyles();
            OnLanguageChanged();
            UpdatePlayState();
            UpdatePlayingItem();
            // The handlers are attached only after the first update, so the bar starts out showing
            // the state the Player already has.
            LanguageProcessor.LanguageChanged += OnLanguageChanged;
            PlayerProcessor.PlayingItemChanged += OnPlayingItemChanged;
            Player.onPlayStateChanged += OnPlayStateChanged;
            Player.onPlayPositionChanged += OnPlayPositionChanged;
        }

        /// <summary>
        /// The play-mode button's bounds in the main window's client coordinates.
        /// </summary>
        public Rectangle PlayModeButtonBounds
        {
            get
            {
                Form form = FindForm();
                // Before the control sits on a form there is nothing to convert to, so the
                // button's bounds are returned relative to this control.
                if (form == null)
                {
                    return this.btnPlayMode.Bounds;
                }
                // The bounds go from this control to screen coordinates, then into the form's
                // client area.
                return form.RectangleToClient(this.RectangleToScreen(this.btnPlayMode.Bounds));
            }
        }

        #region events

        private void btnPlay_Click(object sender, EventArgs e)
        {
            switch (Player.Status)
            {
                case enumPlayerState.STATE_PLAYING:
                    Player.Pause();
                    break;
                case enumPlayerState.STATE_PAUSED:
                    Player.Resume();
                    break;
                // This branch covers stopped, error or no state. The last item played takes
                // precedence over the list's current item. With neither, the file dialog opens.
                default:
                    if (PlayerProcessor.PlayingTrack != null || PlayerProcessor.PlayingTrackItem != null || PlayerProcessor.PlayingStation != null)
                    {
                        PlayerProcessor.PlayLast();
                    }
                    else if (PlayerProcessor.PlayItemHolder != null && PlayerProcessor.PlayItemHolder.CurrentPlayItem != null)
                    {
                        PlayerProcessor.Play(PlayerProcessor.PlayItemHolder.CurrentPlayItem);
                    }
                    else
                    {
                        // This reuses the Browse handler, so an empty selection from the dialog
                        // plays nothing.
                        btnBrowse_Click(sender, e);
                    }
                    break;
            }
        }

        private void btnBrowse_Click(object sender, EventArgs e)
        {
            // Only the first of the returned files is played.
            var files = PlayerProcessor.BrowseFile();
            if (files.Count > 0)
            {
                // A file from the dialog belongs to no list.
                PlayerProcessor.PlayItemHolder = null;
                PlayerProcessor.Play(new Track(files[0]));
            }
        }

        private void btnPrevious_Click(object sender, EventArgs e)
        {
            if (PlayerProcessor.PlayItemHolder != null)
            {
                // The button is enabled only while the holder names a previous item; see
                // UpdateListButtons.
                PlayerProcessor.Play(PlayerProcessor.PlayItemHolder.PreviousPlayItem);
            }
        }

        private void btnNext_Click(object sender, EventArgs e)
        {
            if (PlayerProcessor.PlayItemHolder != null)
            {
                // The button is enabled only while the holder names a next item; see
                // UpdateListButtons.
                PlayerProcessor.Play(PlayerProcessor.PlayItemHolder.NextPlayItem);
            }
        }

        /// <summary>
        /// The tip is made once and stands above the button; it hides itself when it loses
        /// activation, or on a second click.
        /// </summary>
        private void btnVolume_Click(object sender, EventArgs e)
        {
            // The tip is created on the first click only. Its handlers copy every change straight
            // to Player.Volume and Player.Mute, and they are attached once with the tip.
            if (this.volumeTip == null)
            {
                this.volumeTip = new VerticalVolumeTip();
                this.volumeTip.VolumeValue = Player.Volume;
                this.volumeTip.Muted = Player.Mute;
                this.volumeTip.VolumeValueChanged += (s, a) => Player.Volume = this.volumeTip.VolumeValue;
                this.volumeTip.VolumeMutedChanged += (s, a) => Player.Mute = this.volumeTip.Muted;
            }
            else if (this.volumeTip.Visible)
            {
                this.volumeTip.Hide();
                return;
            }
            // The owner is set on each show from the form holding the control at that moment.
            this.volumeTip.Owner = FindForm();
            this.volumeTip.Show();
            // The tip is placed after Show, from the top-centre of the volume button in screen
            // coordinates.
            this.volumeTip.SetLocation(this.btnVolume.PointToScreen(new Point(this.btnVolume.Width / 2, 0)));
            // Raised over its frame, whose middle is not see-through where layered windows aren't.
            this.volumeTip.BringToFront();
            this.volumeTip.Activate();
        }

        /// <summary>
        /// The time under the mouse, from the duration the Player reports.
        /// </summary>
        private long PositionAt(int x)
        {
            // For example, with a duration of 200 and a bar 400 pixels wide, x = 100 gives 200 *
            // 100 / 400 = 50. x is clamped to 0 through Width, so x = 450 gives 200. The width is
            // floored at 1 so a zero-width bar cannot divide by zero. The result is truncated by
            // the cast to long.
            return (long)(Player.Duration * Math.Max(0, Math.Min(x, this.barPosition.Width)) / Math.Max(1, this.barPosition.Width));
        }

        private void barPosition_MouseMove(object sender, MouseEventArgs e)
        {
            // While the duration is unknown or 0, no tip is shown. A tip that is already open
            // stays as it was.
            if (Player.Duration <= 0)
            {
                return;
            }
            // The tip is created lazily on the first hover and then reused. It is hidden, not
            // disposed, on MouseLeave.
            if (this.processTip == null)
            {
                this.processTip = new PlayingProcessTip();
                this.processTip.Owner = FindForm();
            }
            if (!this.processTip.Visible)
            {
                this.processTip.Show();
            }
            this.processTip.SetProcessText(TimeProcessor.SecondToFormattedTimeNoDay(PositionAt(e.X)));
            // The tip follows the mouse along the top edge of the bar.
            this.processTip.SetLocation(this.barPosition.PointToScreen(new Point(e.X, 0)));
        }

        private void barPosition_MouseLeave(object sender, EventArgs e)
        {
            if (this.processTip != null)
            {
                this.processTip.Hide();
            }
        }

        private void barPosition_MouseClick(object sender, MouseEventArgs e)
        {
            // No duration check is made here. With a duration of 0, PositionAt returns 0, so the
            // click seeks to 0.
            Player.Seek((int)PositionAt(e.X));
        }

        private void btnStop_Click(object sender, EventArgs e)
        {
            PlayerProcessor.Stop();
        }

        private void btnPlayMode_Click(object sender, EventArgs e)
        {
            AudioRecorderForm.Instance.ShowPlayModes();
        }

        // The Player raises its events on timer and worker threads; the bar is updated on its own.
        private void OnPlayStateChanged(enumPlayerState state, enumPlayerErrorCode errCode, string errDesc)
        {
            // The error is logged at once on the raising thread. Only the UI update is posted.
            if (state == enumPlayerState.STATE_ERROR)
            {
                log.WarnFormat("Player error, {0}, {1}.", errCode, errDesc);
            }
            PostToUi(UpdatePlayState);
        }

        private void OnPlayPositionChanged(double currentPosition, double totalDuration)
        {
            PostToUi(() =>
            {
                this.lblTime.Text = string.Format("{0} / {1}",
                    TimeProcessor.SecondToFormattedTimeNoDay((long)currentPosition),
                    TimeProcessor.SecondToFormattedTimeNoDay((long)totalDuration));
                // The bar holds a percentage, for example 30 of 120 gives 25. A total duration of
                // 0 leaves it at 0.
                this.barPosition.Value = totalDuration > 0 ? (int)(currentPosition * 100 / totalDuration) : 0;
            });
        }

        private void OnPlayingItemChanged(object sender, EventArgs e)
        {
            PostToUi(UpdatePlayingItem);
        }

        #endregion

        #region display

        /// <summary>
        /// BeginInvoke queues the call on the UI thread and returns at once. If the handle does not
        /// exist yet or the control is disposed, the update is dropped. An
        /// InvalidOperationException from a handle lost between the check and the call is
        /// swallowed, so that update is lost too.
        /// </summary>
        private void PostToUi(MethodInvoker method)
        {
            if (this.IsDisposed || !this.IsHandleCreated)
            {
                return;
            }
            try
            {
                this.BeginInvoke(method);
            }
            catch (InvalidOperationException)
            {
            }
        }

        private void UpdatePlayState()
        {
            // Any state other than playing shows Play. So after an error or a stop, the button
            // offers to start again rather than to resume.
            if (Player.Status == enumPlayerState.STATE_PLAYING)
            {
                this.btnPlay.SetImage(ResMgr.Table.PauseNormal, ResMgr.Table.PauseHover);
                this.btnPlay.CustomText = Lang.Get("Pause");
            }
            else
            {
                this.btnPlay.SetImage(ResMgr.Table.PlayerPlayNormal, ResMgr.Table.PlayerPlayHover);
                this.btnPlay.CustomText = Lang.Get("Play");
            }
            // When stopped or idle, the label shows zero over zero and the bar is emptied.
            if (Player.Status == enumPlayerState.STATE_STOPPED || Player.Status == enumPlayerState.STATE_NONE)
            {
                this.lblTime.Text = string.Format("{0} / {0}", TimeProcessor.SecondToFormattedTimeNoDay(0));
                this.barPosition.Value = 0;
            }
            else if (Player.Status == enumPlayerState.STATE_ERROR)
            {
                // On an error, the time label shows the Player's error text instead, and the bar
                // keeps its last value.
                this.lblTime.Text = string.Format("{0}: {1}", Lang.Get("Error"), Player.GetError());
            }
            // A change of play state can come with a new list holder, so the list buttons are
            // refreshed too.
            UpdateListButtons();
        }

        /// <summary>
        /// Previous and next are enabled while the list holder has an item there.
        /// </summary>
        private void UpdateListButtons()
        {
            // The holder is read once, so both buttons are judged against the same holder.
            IPlayItemHolder holder = PlayerProcessor.PlayItemHolder;
            this.btnPrevious.Enabled = holder != null && holder.PreviousPlayItem != null;
            this.btnNext.Enabled = holder != null && holder.NextPlayItem != null;
        }

        private void UpdatePlayingItem()
        {
            // Exactly one name is shown, taken in this order: track, track item, station.
            if (PlayerProcessor.PlayingTrack != null)
            {
                this.lblName.Text = PlayerProcessor.PlayingTrack.FileTitle;
            }
            else if (PlayerProcessor.PlayingTrackItem != null)
            {
                this.lblName.Text = PlayerProcessor.PlayingTrackItem.TrackName;
            }
            else if (PlayerProcessor.PlayingStation != null)
            {
                this.lblName.Text = PlayerProcessor.PlayingStation.Name;
            }
            else
            {
                // With no current item, the name is cleared.
                this.lblName.Text = "";
            }
            // A new playing item may have new neighbours, so previous and next are re-evaluated.
            UpdateListButtons();
        }

        private void OnLanguageChanged()
        {
            this.btnPrevious.CustomText = Lang.Get("Previous");
            this.btnStop.CustomText = Lang.Get("Stop");
            this.btnNext.CustomText = Lang.Get("Next");
            this.btnPlayMode.CustomText = Lang.Get("PlayMode");
            this.btnBrowse.CustomText = Lang.Get("Browse");
            this.btnVolume.CustomText = Lang.Get("Volume");
            // The Play button's caption depends on the play state, so UpdatePlayState sets it
            // rather than this method.
            UpdatePlayState();
        }

        private void LoadVisualStyles()
        {
            this.btnPrevious.SetImage(ResMgr.Table.PlayerLastNormal, ResMgr.Table.PlayerLastHover);
            this.btnStop.SetImage(ResMgr.Table.PlayerStopNormal, ResMgr.Table.PlayerStopHover);
            this.btnNext.SetImage(ResMgr.Table.PlayerNextNormal, ResMgr.Table.PlayerNextHover);
            // Every button gets a scaled height of 30 and a minimum width of 80, and grows with
            // its caption. OnLayout then places them using the widths that result.
            foreach (RoundButton2 button in new RoundButton2[] { this.btnPrevious, this.btnPlay, this.btnStop, this.btnNext, this.btnBrowse, this.btnVolume, this.btnPlayMode })
            {
                button.Height = DpiProcessor.GetScaledValue(30, ScaleXY.Y);
                button.MinWidth = DpiProcessor.GetScaledValue(80, ScaleXY.X);
                button.AutoWidth = true;
            }
            this.lblName.Font = Fonts.Font12Bold;
            this.lblTime.Font = Fonts.Font11;
            this.lblName.ForeColor = this.lblTime.ForeColor = ResMgr.Table.ContentForeColor;
        }

        /// <summary>
        /// Buttons from the left, centred vertically; the name, the time and the position bar stacked
        /// after them; the volume and play-mode buttons at the right edge.
        /// </summary>
        protected override void OnLayout(LayoutEventArgs e)
        {
            base.OnLayout(e);
            // Layout can be requested before InitializeComponent has created the controls. Until
            // btnPlayMode exists, nothing is placed.
            if (this.btnPlayMode == null)
            {
                return;
            }
            int space = DpiProcessor.GetScaledValue(12, ScaleXY.X);
            int left = DpiProcessor.GetScaledValue(24, ScaleXY.X);
            // After this loop, left is one space past the Next button. The text column starts
            // there.
            foreach (RoundButton2 button in new RoundButton2[] { this.btnPrevious, this.btnPlay, this.btnStop, this.btnNext })
            {
                button.Location = new Point(left, (ClientSize.Height - button.Height) / 2);
                left += button.Width + space;
            }
            // The right-hand buttons are placed from the right edge inward: play mode, then
            // volume, then Browse.
            this.btnPlayMode.Location = new Point(ClientSize.Width - this.btnPlayMode.Width - DpiProcessor.GetScaledValue(24, ScaleXY.X), (ClientSize.Height - this.btnPlayMode.Height) / 2);
            this.btnVolume.Location = new Point(this.btnPlayMode.Left - space - this.btnVolume.Width, this.btnPlayMode.Top);
            this.btnBrowse.Location = new Point(this.btnVolume.Left - space - this.btnBrowse.Width, this.btnPlayMode.Top);
            // The column runs from left + space to one space before Browse, because left + space +
            // width = btnBrowse.Left - space. In a narrow control the width is floored at 0.
            int width = Math.Max(0, this.btnBrowse.Left - space * 2 - left);
            int barHeight = DpiProcessor.GetScaledValue(6, ScaleXY.Y);
            // The name, the time and the bar are stacked and centred vertically as one block.
            int top = (ClientSize.Height - this.lblName.PreferredHeight - this.lblTime.PreferredHeight - barHeight) / 2;
            this.lblName.SetBounds(left + space, top, width, this.lblName.PreferredHeight);
            this.lblTime.SetBounds(left + space, this.lblName.Bottom, width, this.lblTime.PreferredHeight);
            this.barPosition.SetBounds(left + space, this.lblTime.Bottom, width, barHeight);
        }

        #endregion

        #region Designer controls

        private void InitializeComponent()
        {
            this.btnPrevious = new RoundButton2();
            this.btnPlay = new RoundButton2();
            this.btnStop = new RoundButton2();
            this.btnNext = new RoundButton2();
            this.lblName = new Label();
            this.lblTime = new Label();
            this.btnPlayMode = new RoundButton2();
            this.btnBrowse = new RoundButton2();
            this.btnVolume = new RoundButton2();
            this.barPosition = new CustomProgressBar();
            this.SuspendLayout();

            this.btnPrevious.Enabled = false;
            this.btnPrevious.Cursor = Cursors.Hand;
            this.btnPrevious.Name = "btnPrevious";
            this.btnPrevious.Click += new EventHandler(this.btnPrevious_Click);
            this.btnPlay.ColorStyle = RoundButton2.ColorStyles.Blue;
            this.btnPlay.Solid = true;

            this.btnPlay.Cursor = Cursors.Hand;
            this.btnPlay.Name = "btnPlay";
            this.btnPlay.Click += new EventHandler(this.btnPlay_Click);

            this.btnStop.Cursor = Cursors.Hand;
            this.btnStop.Name = "btnStop";
            this.btnStop.Click += new EventHandler(this.btnStop_Click);

            this.btnNext.Enabled = false;
            this.btnNext.Cursor = Cursors.Hand;
            this.btnNext.Name = "btnNext";
            this.btnNext.Click += new EventHandler(this.btnNext_Click);

            this.btnBrowse.Cursor = Cursors.Hand;
            this.btnBrowse.Name = "btnBrowse";
            this.btnBrowse.Click += new EventHandler(this.btnBrowse_Click);

            this.btnVolume.Cursor = Cursors.Hand;
            this.btnVolume.Name = "btnVolume";
            this.btnVolume.Click += new EventHandler(this.btnVolume_Click);

            this.barPosition.Cursor = Cursors.Hand;
            this.barPosition.Name = "barPosition";
            this.barPosition.MouseMove += new MouseEventHandler(this.barPosition_MouseMove);
            this.barPosition.MouseLeave += new EventHandler(this.barPosition_MouseLeave);
            this.barPosition.MouseClick += new MouseEventHandler(this.barPosition_MouseClick);

            this.lblName.AutoEllipsis = true;
            this.lblName.Name = "lblName";

            this.lblTime.Name = "lblTime";

            this.btnPlayMode.Name = "btnPlayMode";
            this.btnPlayMode.Click += new EventHandler(this.btnPlayMode_Click);

            this.Controls.Add(this.btnPrevious);
            this.Controls.Add(this.btnPlay);
            this.Controls.Add(this.btnStop);
            this.Controls.Add(this.btnNext);
            this.Controls.Add(this.lblName);
            this.Controls.Add(this.lblTime);
            this.Controls.Add(this.btnPlayMode);
            this.Controls.Add(this.btnBrowse);
            this.Controls.Add(this.btnVolume);
            this.Controls.Add(this.barPosition);
            this.Name = "PlayerControl";
            this.ResumeLayout(false);
        }

        /// <summary>
        /// The static events are detached here, so they stop holding and calling this control. The
        /// two tips are separate forms and are not in Controls, so they are disposed explicitly.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                LanguageProcessor.LanguageChanged -= OnLanguageChanged;
                PlayerProcessor.PlayingItemChanged -= OnPlayingItemChanged;
                Player.onPlayStateChanged -= OnPlayStateChanged;
                Player.onPlayPositionChanged -= OnPlayPositionChanged;
                if (this.volumeTip != null)
                {
                    this.volumeTip.Dispose();
                }
                if (this.processTip != null)
                {
                    this.processTip.Dispose();
                }
            }
            base.Dispose(disposing);
        }

        #endregion
    }
}
