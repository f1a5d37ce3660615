/*
 * The player bar under every page but the record page. Play pauses or resumes the shared Player,
 * or, when nothing is current, plays the last item again (PlayerProcessor.PlayLast) or else a file
 * the user picks (PlayerProcessor.BrowseFile, Play). Stop goes through PlayerProcessor.Stop. The
 * bar shows the current item's name and the position and duration the Player reports. Previous
 * and next stay disabled until there is a play list to walk. The play-mode button opens the main
 * window's play-mode popup, placed by PlayModeButtonBounds in that window's client coordinates.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using log4net;
using Zenvitor.AudioPlayer;
using Zenvitor.AudioRecorder.Data;
using Zenvitor.AudioRecorder.Processors;
using Zenvitor.AudioRecorder.Resource;
using Zenvitor.CommUtilities;

namespace Zenvitor.AudioRecorder.Controls
{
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

        public PlayerControl()
        {
            InitializeComponent();
            LoadVisualStyles();
            OnLanguageChanged();
            UpdatePlayState();
            UpdatePlayingItem();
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
                if (form == null)
                {
                    return this.btnPlayMode.Bounds;
                }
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
                default:
                    if (PlayerProcessor.PlayingTrack != null || PlayerProcessor.PlayingTrackItem != null || PlayerProcessor.PlayingStation != null)
                    {
                        PlayerProcessor.PlayLast();
                    }
                    else
                    {
                        var files = PlayerProcessor.BrowseFile();
                        if (files.Count > 0)
                        {
                            PlayerProcessor.Play(new Track(files[0]));
                        }
                    }
                    break;
            }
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
            });
        }

        private void OnPlayingItemChanged(object sender, EventArgs e)
        {
            PostToUi(UpdatePlayingItem);
        }

        #endregion

        #region display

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
            if (Player.Status == enumPlayerState.STATE_STOPPED || Player.Status == enumPlayerState.STATE_NONE)
            {
                this.lblTime.Text = string.Format("{0} / {0}", TimeProcessor.SecondToFormattedTimeNoDay(0));
            }
        }

        private void UpdatePlayingItem()
        {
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
                this.lblName.Text = "";
            }
        }

        private void OnLanguageChanged()
        {
            this.btnPrevious.CustomText = Lang.Get("Previous");
            this.btnStop.CustomText = Lang.Get("Stop");
            this.btnNext.CustomText = Lang.Get("Next");
            this.btnPlayMode.CustomText = Lang.Get("PlayMode");
            UpdatePlayState();
        }

        private void LoadVisualStyles()
        {
            this.btnPrevious.SetImage(ResMgr.Table.PlayerLastNormal, ResMgr.Table.PlayerLastHover);
            this.btnStop.SetImage(ResMgr.Table.PlayerStopNormal, ResMgr.Table.PlayerStopHover);
            this.btnNext.SetImage(ResMgr.Table.PlayerNextNormal, ResMgr.Table.PlayerNextHover);
            foreach (RoundButton2 button in new RoundButton2[] { this.btnPrevious, this.btnPlay, this.btnStop, this.btnNext, this.btnPlayMode })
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
        /// Buttons from the left, centred vertically; the name and the time stacked after them; the
        /// play-mode button at the right edge.
        /// </summary>
        protected override void OnLayout(LayoutEventArgs e)
        {
            base.OnLayout(e);
            if (this.btnPlayMode == null)
            {
                return;
            }
            int space = DpiProcessor.GetScaledValue(12, ScaleXY.X);
            int left = DpiProcessor.GetScaledValue(24, ScaleXY.X);
            foreach (RoundButton2 button in new RoundButton2[] { this.btnPrevious, this.btnPlay, this.btnStop, this.btnNext })
            {
                button.Location = new Point(left, (ClientSize.Height - button.Height) / 2);
                left += button.Width + space;
            }
            this.btnPlayMode.Location = new Point(ClientSize.Width - this.btnPlayMode.Width - DpiProcessor.GetScaledValue(24, ScaleXY.X), (ClientSize.Height - this.btnPlayMode.Height) / 2);
            int width = Math.Max(0, this.btnPlayMode.Left - space - left);
            int top = (ClientSize.Height - this.lblName.PreferredHeight - this.lblTime.PreferredHeight) / 2;
            this.lblName.SetBounds(left + space, top, width, this.lblName.PreferredHeight);
            this.lblTime.SetBounds(left + space, this.lblName.Bottom, width, this.lblTime.PreferredHeight);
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
            this.SuspendLayout();

            this.btnPrevious.Enabled = false;
            this.btnPrevious.Name = "btnPrevious";
            this.btnPlay.ColorStyle = RoundButton2.ColorStyles.Blue;
            this.btnPlay.Solid = true;

            this.btnPlay.Cursor = Cursors.Hand;
            this.btnPlay.Name = "btnPlay";
            this.btnPlay.Click += new EventHandler(this.btnPlay_Click);

            this.btnStop.Cursor = Cursors.Hand;
            this.btnStop.Name = "btnStop";
            this.btnStop.Click += new EventHandler(this.btnStop_Click);

            this.btnNext.Enabled = false;
            this.btnNext.Name = "btnNext";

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
            this.Name = "PlayerControl";
            this.ResumeLayout(false);
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                LanguageProcessor.LanguageChanged -= OnLanguageChanged;
                PlayerProcessor.PlayingItemChanged -= OnPlayingItemChanged;
                Player.onPlayStateChanged -= OnPlayStateChanged;
                Player.onPlayPositionChanged -= OnPlayPositionChanged;
            }
            base.Dispose(disposing);
        }

        #endregion
    }
}
