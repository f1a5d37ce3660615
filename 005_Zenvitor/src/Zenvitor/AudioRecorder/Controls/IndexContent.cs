/*
 * The record page. Its big button starts a recording through RecordProcessor.Start and stops it
 * through RecordProcessor.Stop; the pause button toggles through RecordProcessor.PauseOrResume.
 * The recorder's own events (Rec) drive the button images, the status line and the elapsed time.
 * The three small buttons below open the source, input and format popups through the handlers the
 * main window passes to SetRecHandlers; their bounds, and the record button's centre, are given in
 * the main window's client coordinates, where the popups and the first-run guide are placed.
 */
using System;
using System.Diagnostics;
using System.Drawing;
using System.Windows.Forms;
using log4net;
using Zenvitor.AudioRecorder.Processors;
using Zenvitor.AudioRecorder.Resource;
using Zenvitor.CommUtilities;
using Zenvitor.RecordAudio;

namespace Zenvitor.AudioRecorder.Controls
{
    public class IndexContent : BaseContent
    {
        private static ILog log = LogManager.GetLogger(typeof(IndexContent));

        private Label lblTitle;
        private RoundButton2 btnRecord;
        private RoundButton2 btnPause;
        private Label lblTime;
        private Label lblStatus;
        private RoundButton2 btnRecVolume;
        private RoundButton2 btnRecInput;
        private RoundButton2 btnRecFormat;
        /// <summary>
        /// The timer refreshes the time label every 500 ms while a recording runs. OnRecStart
        /// starts it, and OnRecStopped and OnFormClosing stop it.
        /// </summary>
        private Timer timeTimer;

        /// <summary>
        /// These stay null until SetRecHandlers is called, and each click handler checks for null,
        /// so an early click does nothing.
        /// </summary>
        private Action recVolumeHandler;
        private Action recInputHandler;
        private Action recFormatHandler;

        /// <summary>
        /// Time recorded so far: runs while recording, holds while paused, resets on stop.
        /// </summary>
        private Stopwatch recWatch = new Stopwatch();

        public IndexContent()
        {
            InitializeComponent();
            LoadVisualStyles();
            // The paused flag is passed as false here. A recording that is already paused shows as
            // running until OnInitialize's OnLanguageChanged reads Rec.Status.
            UpdateRecState(RecordProcessor.IsRecording, false);
        }

        #region public members

        /// <summary>
        /// The main window's handlers for the source, input and format buttons.
        /// </summary>
        public void SetRecHandlers(Action recVolume, Action recInput, Action recFormat)
        {
            // Each call replaces all three handlers; passing null for one makes its button's click
            // do nothing.
            this.recVolumeHandler = recVolume;
            this.recInputHandler = recInput;
            this.recFormatHandler = recFormat;
        }

        /// <summary>
        /// Centre of the record button in the main window's client coordinates.
        /// </summary>
        public Point GetRecordButtonCenterPoint()
        {
            Rectangle rect = GetBoundsInForm(this.btnRecord);
            // Integer halves: bounds at (100, 40), 181 wide and 57 high, give the centre (190,
            // 68).
            return new Point(rect.Left + rect.Width / 2, rect.Top + rect.Height / 2);
        }

        public Rectangle RecVolumeBtnBounds
        {
            // The bounds are worked out again on each read, so they follow the current layout and
            // window position.
            get { return GetBoundsInForm(this.btnRecVolume); }
        }

        public Rectangle RecInputBtnBounds
        {
            get { return GetBoundsInForm(this.btnRecInput); }
        }

        public Rectangle RecFormatBtnBounds
        {
            get { return GetBoundsInForm(this.btnRecFormat); }
        }

        #endregion

        #region BaseContent

        public override void OnInitialize()
        {
            base.OnInitialize();
            // Texts and button state are set before the subscriptions below, so the page is
            // complete before the first event arrives.
            OnLanguageChanged();
            // These are static events that outlive the page. OnFormClosing removes each one, so
            // any subscription added here needs its matching removal there.
            LanguageProcessor.LanguageChanged += OnLanguageChanged;
            AppConfig.PropertyChanged += OnAppConfigChanged;
            Rec.onStart += OnRecStart;
            Rec.onPaused += OnRecPaused;
            Rec.onResume += OnRecResume;
            Rec.onStopped += OnRecStopped;
            Rec.onError += OnRecError;
        }

        public override void OnFormClosing()
        {
            base.OnFormClosing();
            // The timer is stopped so that no more ticks update the time label while the window
            // closes.
            this.timeTimer.Stop();
            LanguageProcessor.LanguageChanged -= OnLanguageChanged;
            AppConfig.PropertyChanged -= OnAppConfigChanged;
            Rec.onStart -= OnRecStart;
            Rec.onPaused -= OnRecPaused;
            Rec.onResume -= OnRecResume;
            Rec.onStopped -= OnRecStopped;
            Rec.onError -= OnRecError;
        }

        #endregion

        #region events

        private void btnRecord_Click(object sender, EventArgs e)
        {
            // The choice is made from RecordProcessor.IsRecording, not from the button's look. The
            // images and captions change only when Rec's start or stop event arrives.
            if (RecordProcessor.IsRecording)
            {
                RecordProcessor.Stop();
            }
            else
            {
                // Start gets the owning form, or the containing form when OwnerForm is null.
                RecordProcessor.Start(this.OwnerForm ?? FindForm());
            }
        }

        private void btnPause_Click(object sender, EventArgs e)
        {
            // This handler is reachable only while recording, because UpdateRecState enables Pause
            // only then.
            RecordProcessor.PauseOrResume();
        }

        private void btnRecVolume_Click(object sender, EventArgs e)
        {
            if (this.recVolumeHandler != null) this.recVolumeHandler();
        }

        private void btnRecInput_Click(object sender, EventArgs e)
        {
            if (this.recInputHandler != null) this.recInputHandler();
        }

        private void btnRecFormat_Click(object sender, EventArgs e)
        {
            if (this.recFormatHandler != null) this.recFormatHandler();
        }

        private void timeTimer_Tick(object sender, EventArgs e)
        {
            UpdateTime();
        }

        private void OnAppConfigChanged(string propertyName)
        {
            // Only a change of the record format touches this page; other property names are
            // ignored.
            if (propertyName == "RecAudioFormat")
            {
                SafeInvokeCallback(UpdateFormatText, false);
            }
        }

        // Rec raises its events on the recorder's thread; every UI change is posted to this page.
        private void OnRecStart(string outputFile)
        {
            SafeInvokeCallback(() =>
            {
                // Reset comes before Start, so each new recording counts from zero whatever time
                // was left from before.
                this.recWatch.Reset();
                this.recWatch.Start();
                this.timeTimer.Start();
                UpdateRecState(true, false);
            }, false);
        }

        private void OnRecPaused(long millisecond)
        {
            SafeInvokeCallback(() =>
            {
                // Stopping the stopwatch keeps its elapsed time, so OnRecResume's Start carries on
                // from the paused value.
                this.recWatch.Stop();
                UpdateRecState(true, true);
            }, false);
        }

        private void OnRecResume()
        {
            SafeInvokeCallback(() =>
            {
                this.recWatch.Start();
                UpdateRecState(true, false);
            }, false);
        }

        private void OnRecStopped(enumRecStopType stopType, string outputFile, bool fileDeleted, long duration, long size)
        {
            SafeInvokeCallback(() =>
            {
                // The timer stops before the reset. UpdateRecState then calls UpdateTime, so the
                // label shows the zero time straight away instead of the last reading.
                this.timeTimer.Stop();
                this.recWatch.Reset();
                UpdateRecState(false, false);
            }, false);
        }

        private void OnRecError(enumErrorCode errorCode, string message)
        {
            // The error is written to the log on the recorder's thread. Only the label change is
            // posted to the page.
            log.ErrorFormat("Recording error shown on the record page, {0}, {1}.", errorCode, message);
            SafeInvokeCallback(() =>
            {
                // The status reads as the translated "Error" prefix, a colon and the message. It
                // stays until the next UpdateRecState rewrites the status line.
                this.lblStatus.Text = string.Format("{0}: {1}", Lang.Get("Error"), message);
            }, false);
        }

        #endregion

        #region display

        /// <summary>
        /// The record button switches between Record and Stop, and the pause button between Pause
        /// and Resume. Pause is enabled only while recording, and the time label is refreshed at
        /// the end.
        /// </summary>
        private void UpdateRecState(bool recording, bool paused)
        {
            if (recording)
            {
                this.btnRecord.SetImage(ResMgr.Table.StopNormal, ResMgr.Table.StopHover);
                this.btnRecord.CustomText = Lang.Get("Stop");
            }
            else
            {
                this.btnRecord.SetImage(ResMgr.Table.RecordButtonNormal, ResMgr.Table.RecordButtonHover);
                this.btnRecord.CustomText = Lang.Get("Record");
            }
            if (paused)
            {
                this.btnPause.SetImage(ResMgr.Table.ResumeNormal, ResMgr.Table.ResumeHover);
                this.btnPause.CustomText = Lang.Get("Resume");
            }
            else
            {
                this.btnPause.SetImage(ResMgr.Table.PauseNormal, ResMgr.Table.PauseHover);
                this.btnPause.CustomText = Lang.Get("Pause");
            }
            this.btnPause.Enabled = recording;
            // Not recording always gives the idle text, whatever paused is. Recording and paused
            // gives the paused text, and recording alone gives the recording text.
            this.lblStatus.Text = Lang.Get(!recording ? "RecordStatusIdle" : paused ? "RecordStatusPaused" : "RecordStatusRecording");
            UpdateTime();
        }

        private void UpdateTime()
        {
            // Elapsed seconds are truncated, so 83.9 s shows as 83 s. With 500 ms ticks, a new
            // second appears on screen at most about half a second late.
            this.lblTime.Text = TimeProcessor.SecondToFormattedTimeNoDay((long)this.recWatch.Elapsed.TotalSeconds);
        }

        private void UpdateFormatText()
        {
            // The translated "Format" label is followed by the configured format value, for
            // example "Format: mp3".
            this.btnRecFormat.CustomText = string.Format("{0}: {1}", Lang.Get("Format"), AppConfig.RecAudioFormat);
        }

        private void OnLanguageChanged()
        {
            this.lblTitle.Text = Lang.Get("Record");
            this.btnRecVolume.CustomText = Lang.Get("RecordSource");
            this.btnRecInput.CustomText = Lang.Get("Input");
            UpdateFormatText();
            // UpdateRecState runs again so the button captions and status take the new language.
            // The paused flag comes from Rec.Status because the page keeps no copy of it.
            UpdateRecState(RecordProcessor.IsRecording, Rec.Status == enumRecState.Paused);
        }

        private void LoadVisualStyles()
        {
            this.lblTitle.Font = Fonts.Font14Bold;
            this.lblTime.Font = Fonts.Font24Bold;
            this.lblStatus.Font = Fonts.Font12;
            this.lblTitle.ForeColor = this.lblTime.ForeColor = this.lblStatus.ForeColor = ResMgr.Table.ContentForeColor;
            // The design sizes are scaled through DpiProcessor, so the layout arithmetic in
            // OnLayout works in scaled pixels.
            this.btnRecord.Size = DpiProcessor.GetScaledSize(180, 56);
            this.btnPause.Size = DpiProcessor.GetScaledSize(120, 40);
            foreach (RoundButton2 button in new RoundButton2[] { this.btnRecVolume, this.btnRecInput, this.btnRecFormat })
            {
                button.Size = DpiProcessor.GetScaledSize(150, 32);
            }
        }

        /// <summary>
        /// Title at the top left; the record button centred a third of the way down with the pause
        /// button to its right; time and status below it; the three setting buttons centred in a
        /// row near the bottom.
        /// </summary>
        protected override void OnLayout(LayoutEventArgs e)
        {
            base.OnLayout(e);
            // Layout can be requested before InitializeComponent has created the controls; in that
            // case nothing is placed.
            if (this.btnRecord == null)
            {
                return;
            }
            int margin = DpiProcessor.GetScaledValue(24, ScaleXY.X);
            int space = DpiProcessor.GetScaledValue(16, ScaleXY.Y);
            this.lblTitle.Location = new Point(margin, space);

            // The button is centred horizontally, with its vertical centre a third of the way
            // down, but never above the title. With a height of 600 and a button height of 56, the
            // top is 200 - 28 = 172, unless the title's bottom plus space is lower than that.
            this.btnRecord.Location = new Point((ClientSize.Width - this.btnRecord.Width) / 2, Math.Max(this.lblTitle.Bottom + space, ClientSize.Height / 3 - this.btnRecord.Height / 2));
            // Pause sits one margin to the right of the record button, centred on it vertically.
            this.btnPause.Location = new Point(this.btnRecord.Right + margin, this.btnRecord.Top + (this.btnRecord.Height - this.btnPause.Height) / 2);

            // Both labels span the full width, so their centred text lines up with the record
            // button's centre.
            this.lblTime.SetBounds(0, this.btnRecord.Bottom + space, ClientSize.Width, this.lblTime.PreferredHeight);
            this.lblStatus.SetBounds(0, this.lblTime.Bottom + space / 2, ClientSize.Width, this.lblStatus.PreferredHeight);

            // Three buttons with two margins between them: buttons 150 wide with a margin of 24
            // give 498. In a 700-wide page the row then starts at 101.
            int rowWidth = this.btnRecVolume.Width * 3 + margin * 2;
            int left = (ClientSize.Width - rowWidth) / 2;
            // The row sits three spaces above the bottom edge, but is pushed down below the status
            // label when the page is too short for that.
            int top = Math.Max(this.lblStatus.Bottom + space, ClientSize.Height - this.btnRecVolume.Height - space * 3);
            foreach (RoundButton2 button in new RoundButton2[] { this.btnRecVolume, this.btnRecInput, this.btnRecFormat })
            {
                button.Location = new Point(left, top);
                left += button.Width + margin;
            }
        }

        /// <summary>
        /// A control's bounds in the client coordinates of the window that holds this page.
        /// </summary>
        private Rectangle GetBoundsInForm(Control control)
        {
            // OwnerForm is preferred, so the coordinates match the window where the popups and
            // guide are placed, even when FindForm would give another form.
            Form form = this.OwnerForm ?? FindForm();
            if (form == null)
            {
                // With no form yet, the bounds are relative to the control's own parent.
                return control.Bounds;
            }
            // The bounds go from parent coordinates to screen coordinates and then to the form's
            // client area, which works however deeply the control is nested.
            return form.RectangleToClient(control.Parent.RectangleToScreen(control.Bounds));
        }

        #endregion

        #region Designer controls

        private void InitializeComponent()
        {
            this.lblTitle = new Label();
            this.btnRecord = new RoundButton2();
            this.btnPause = new RoundButton2();
            this.lblTime = new Label();
            this.lblStatus = new Label();
            this.btnRecVolume = new RoundButton2();
            this.btnRecInput = new RoundButton2();
            this.btnRecFormat = new RoundButton2();
            this.timeTimer = new Timer();
            this.SuspendLayout();

            this.lblTitle.AutoSize = true;
            this.lblTitle.Name = "lblTitle";
            this.lblTitle.Text = "Record";

            this.btnRecord.AutoWidth = false;
            this.btnRecord.ColorStyle = RoundButton2.ColorStyles.Red;
            this.btnRecord.Solid = true;
            this.btnRecord.Font = Fonts.Font14Bold;
            this.btnRecord.Cursor = Cursors.Hand;
            this.btnRecord.Name = "btnRecord";
            this.btnRecord.Click += new EventHandler(this.btnRecord_Click);

            this.btnPause.AutoWidth = false;
            this.btnPause.Cursor = Cursors.Hand;
            this.btnPause.Name = "btnPause";
            this.btnPause.Click += new EventHandler(this.btnPause_Click);

            this.lblTime.AutoSize = false;
            this.lblTime.Name = "lblTime";
            this.lblTime.TextAlign = ContentAlignment.MiddleCenter;

            this.lblStatus.AutoSize = false;
            this.lblStatus.Name = "lblStatus";
            this.lblStatus.TextAlign = ContentAlignment.MiddleCenter;

            this.btnRecVolume.AutoWidth = false;
            this.btnRecVolume.Name = "btnRecVolume";
            this.btnRecVolume.Click += new EventHandler(this.btnRecVolume_Click);

            this.btnRecInput.AutoWidth = false;
            this.btnRecInput.Name = "btnRecInput";
            this.btnRecInput.Click += new EventHandler(this.btnRecInput_Click);

            this.btnRecFormat.AutoWidth = false;
            this.btnRecFormat.ColorStyle = RoundButton2.ColorStyles.Blue;
            this.btnRecFormat.Name = "btnRecFormat";
            this.btnRecFormat.Click += new EventHandler(this.btnRecFormat_Click);

            this.timeTimer.Interval = 500;
            this.timeTimer.Tick += new EventHandler(this.timeTimer_Tick);

            this.Controls.Add(this.lblTitle);
            this.Controls.Add(this.btnRecord);
            this.Controls.Add(this.btnPause);
            this.Controls.Add(this.lblTime);
            this.Controls.Add(this.lblStatus);
            this.Controls.Add(this.btnRecVolume);
            this.Controls.Add(this.btnRecInput);
            this.Controls.Add(this.btnRecFormat);
            this.Name = "IndexContent";
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                // The timer belongs to the page, so it is disposed along with it.
                this.timeTimer.Dispose();
            }
            base.Dispose(disposing);
        }

        #endregion
    }
}
