/*
 * Shows a modal trial reminder to unregistered users and turns the user's choice into a yes/no
 * answer for the caller. WarnTrial builds the form, copies its options into the countdown,
 * highlight and evaluate properties, and shows it. OnShown reads those options, and the timer
 * re-enables the evaluate button after five ticks. Registering successfully, or evaluating while
 * evaluation is allowed, closes the dialog with OK. Every other way out leaves Cancel, so the
 * caller should stop.
 */
using Zenvitor.AudioRecorder.Controls;
using Zenvitor.AudioRecorder.Processors;
using Zenvitor.AudioRecorder.Resource;
using Zenvitor.AudioRecorder.Utilities;
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace Zenvitor.AudioRecorder.Forms
{
    public class TrialReminderForm : PopupFrameForm
    {
        /// <summary>
        /// Returns true without any UI when already registered. Otherwise returns true only if the
        /// dialog closed with OK.
        /// </summary>
        public static bool WarnTrial(Form callerForm, bool countDown = true, int highlightIndex = 0, bool disableEvalute = false)
        {
            if (RegisterMgr.IsRegistered) { return true; }

            DialogResult result = DialogResult.Cancel;

            using (TrialReminderForm form = new TrialReminderForm())
            {
                form.Owner = callerForm;
                // With no owner, CenterParent has nothing to centre on, so the form falls back to
                // the screen centre.
                form.StartPosition = form.Owner != null ? FormStartPosition.CenterParent : FormStartPosition.CenterScreen;

                // These must be set before ShowDialog because OnShown reads them once, when the
                // form first appears.
                form.CountDown = countDown;
                form.HighlightLimitationIndex = highlightIndex;
                form.DisableEvalute = disableEvalute;
                result = form.ShowDialog();
            }

            return result == DialogResult.OK ? true : false;
        }

        public bool CountDown { get; set; }

        public int HighlightLimitationIndex { get; set; }

        public bool DisableEvalute { get; set; }

        private bool componentInitialize;

        /// <summary>
        /// Private, so instances come only from WarnTrial.
        /// </summary>
        private TrialReminderForm()
        {
            this.InitializeComponent();
            // Set after InitializeComponent so that size changes raised while the designer code
            // sets ClientSize are ignored by OnSizeChanged.
            this.componentInitialize = true;

            this.HighlightLimitationIndex = 0;

            this.Font = Fonts.Font12;
            this.lblLimitationsTitle.Font = this.lblBenefitTitle.Font = Fonts.Font16Bold;

            this.LoadVisualStyles();
            // This sets the evaluate button to its language text. OnShown later replaces that text
            // with the countdown when CountDown is on.
            this.OnLanguageChanged();
        }

        protected override void OnSizeChanged(EventArgs e)
        {
            base.OnSizeChanged(e);

            if (this.componentInitialize)
            {
                // Keeps equal margins on both sides; for example, a client width of 674 with Left
                // 13 gives 674 - 26 = 648.
                this.lblSeperator.Width = this.ClientSize.Width - this.lblSeperator.Left * 2;
                this.lblSeperator.Height = 1;
            }
        }

        protected override void OnShown(EventArgs e)
        {
            base.OnShown(e);

            if (this.CountDown)
            {
                this.btnEvaluate.Enabled = false;
                // The timer ticks every 1000 ms. The button shows 5, then 4, 3, 2 and 1, and is
                // enabled on the fifth tick, about five seconds after the form appears.
                this.evaluateCountdownTime = 5;
                this.btnEvaluate.CustomText = this.evaluateCountdownTime.ToString();
                this.countDownTimer.Start();
            }

            // Index 1 to 3 colours that label red. Zero, the default, or any other value
            // highlights nothing, and lblLimitations4 can never be highlighted.
            if (this.HighlightLimitationIndex == 1)
            {
                this.lblLimitations1.ForeColor = Color.Red;
            }
            else if (this.HighlightLimitationIndex == 2)
            {
                this.lblLimitations2.ForeColor = Color.Red;
            }
            else if (this.HighlightLimitationIndex == 3)
            {
                this.lblLimitations3.ForeColor = Color.Red;
            }
        }

        private void btnPurchase_Click(object sender, EventArgs e)
        {
            FileManager.OpenUrl(Url.Purchase);
        }

        private void btnRegister_Click(object sender, EventArgs e)
        {
            // Drops TopMost so that the register dialog is not hidden behind this form, then
            // restores the old value when that dialog closes.
            bool topMosted = this.TopMost;
            this.TopMost = false;

            using (RegisterForm registerForm = new RegisterForm())
            {
                registerForm.FormClosed += (ss, ee) => { this.TopMost = topMosted; };

                // A failed or cancelled registration leaves this form open with its buttons still
                // usable.
                if (registerForm.ShowDialog() == DialogResult.OK)
                {
                    this.DialogResult = DialogResult.OK;
                }
            }
        }

        private void btnEvaluate_Click(object sender, EventArgs e)
        {
            // Overrides the form result whenever this handler runs. With DisableEvalute set, this
            // button can only cancel.
            this.DialogResult = this.DisableEvalute ? DialogResult.Cancel : DialogResult.OK;
        }

        /// <summary>
        /// Seconds left before evaluating is allowed. It is set only by OnShown.
        /// </summary>
        private int evaluateCountdownTime;
        private void countDownTimer_Tick(object sender, EventArgs e)
        {
            this.evaluateCountdownTime--;

            if (evaluateCountdownTime > 0)
            {
                this.btnEvaluate.CustomText = this.evaluateCountdownTime.ToString();
            }
            else
            {
                this.btnEvaluate.Enabled = true;
                this.countDownTimer.Stop();
                // When DisableEvalute is set, the text reads Cancel to match what the click
                // handler will do.
                this.btnEvaluate.CustomText = this.DisableEvalute ? CommUtilities.Lang.Get("Cancel") : CommUtilities.Lang.Get("Evaluate");
            }
        }

        private void LoadVisualStyles()
        {
            this.picIcon.Image = ResMgr.Table.TrialReminderIcon;
            // All limitation rows share one icon, and all benefit rows share another.
            this.picInvalid1.Image = this.picInvalid2.Image = this.picInvalid3.Image = this.picInvalid4.Image = ResMgr.Table.Invalid;
            this.picTick1.Image = this.picTick2.Image = this.picTick3.Image = this.picTick4.Image = this.picTick5.Image = ResMgr.Table.Tick;

            this.ForeColor = ResMgr.Table.ContentForeColor;
            this.lblLimitationsTitle.ForeColor = this.lblBenefitTitle.ForeColor = ResMgr.Table.ContentHighlightColor;
        }

        private void OnLanguageChanged()
        {
            this.Text = CommUtilities.Lang.Get("TrialVersionReminder");
            this.lblLimitationsTitle.Text = CommUtilities.Lang.Get("Limitations");
            // The language keys do not follow the label numbers, so HighlightLimitationIndex
            // refers to the label's position, not to the key.
            this.lblLimitations1.Text = CommUtilities.Lang.Get("Limitations2");
            // Adds the remaining count to the text. For example, with TrialLeftTimes at 3, the
            // "[#count#]" placeholder in the LeftCount text becomes "3", and the result is
            // appended in parentheses.
            this.lblLimitations2.Text = string.Format("{0} ({1})", CommUtilities.Lang.Get("Limitations4"), CommUtilities.Lang.Get("LeftCount").Replace("[#count#]", MusicIdentifyProcessor.TrialLeftTimes.ToString()));
            this.lblLimitations3.Text = CommUtilities.Lang.Get("Limitations1");
            this.lblLimitations4.Text = CommUtilities.Lang.Get("Limitations3");
            this.lblBenefitTitle.Text = CommUtilities.Lang.Get("Benefits");
            this.lblBenefit1.Text = CommUtilities.Lang.Get("Benefits1");
            this.lblBenefit2.Text = CommUtilities.Lang.Get("Benefits2");
            this.lblBenefit3.Text = CommUtilities.Lang.Get("Benefits3");
            this.lblBenefit4.Text = CommUtilities.Lang.Get("Benefits4");
            this.lblBenefit5.Text = CommUtilities.Lang.Get("Benefits5");
            this.btnRegister.CustomText = CommUtilities.Lang.Get("Register");
            this.btnPurchase.CustomText = CommUtilities.Lang.Get("OrderNow");
            this.btnEvaluate.CustomText = CommUtilities.Lang.Get("Evaluate");
        }

        private IContainer components;
        private Label lblSeperator;
        private Label lblBenefitTitle;
        private Label lblBenefit1;
        private Label lblBenefit2;
        private Label lblBenefit3;
        private Label lblBenefit4;
        private Label lblBenefit5;
        private RoundButton2 btnRegister;
        private RoundButton2 btnPurchase;
        private RoundButton2 btnEvaluate;
        private PictureBox picTick1;
        private PictureBox picTick2;
        private PictureBox picTick3;
        private PictureBox picTick4;
        private PictureBox picTick5;
        private Panel pnlBottom;
        private Panel pnlContent;
        private Label lblLimitations4;
        private Label lblLimitations3;
        private Label lblLimitations2;
        private Label lblLimitations1;
        private Label lblLimitationsTitle;
        private PictureBox picIcon;
        private PictureBox picInvalid4;
        private PictureBox picInvalid3;
        private PictureBox picInvalid2;
        private PictureBox picInvalid1;
        /// <summary>
        /// Created with the components container, so Dispose releases it along with the container.
        /// </summary>
        private Timer countDownTimer;

        protected override void Dispose(bool disposing)
        {
            if (disposing && this.components != null)
            {
                this.components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Fixed layout at 96 DPI with DPI autoscaling. Enter triggers btnRegister as the accept
        /// button, and Escape is routed to btnEvaluate as the cancel button.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new Container();
            this.lblSeperator = new Label();
            this.lblBenefitTitle = new Label();
            this.lblBenefit1 = new Label();
            this.lblBenefit2 = new Label();
            this.lblBenefit3 = new Label();
            this.lblBenefit4 = new Label();
            this.lblBenefit5 = new Label();
            this.btnRegister = new RoundButton2();
            this.btnPurchase = new RoundButton2();
            this.btnEvaluate = new RoundButton2();
            this.picTick1 = new PictureBox();
            this.picTick2 = new PictureBox();
            this.picTick3 = new PictureBox();
            this.picTick4 = new PictureBox();
            this.picTick5 = new PictureBox();
            this.pnlBottom = new Panel();
            this.pnlContent = new Panel();
            this.picInvalid4 = new PictureBox();
            this.picInvalid3 = new PictureBox();
            this.picInvalid2 = new PictureBox();
            this.picInvalid1 = new PictureBox();
            this.picIcon = new PictureBox();
            this.lblLimitations4 = new Label();
            this.lblLimitations3 = new Label();
            this.lblLimitations2 = new Label();
            this.lblLimitations1 = new Label();
            this.lblLimitationsTitle = new Label();
            this.countDownTimer = new Timer(this.components);
            ((ISupportInitialize)this.picTick1).BeginInit();
            ((ISupportInitialize)this.picTick2).BeginInit();
            ((ISupportInitialize)this.picTick3).BeginInit();
            ((ISupportInitialize)this.picTick4).BeginInit();
            ((ISupportInitialize)this.picTick5).BeginInit();
            this.pnlBottom.SuspendLayout();
            this.pnlContent.SuspendLayout();
            ((ISupportInitialize)this.picInvalid4).BeginInit();
            ((ISupportInitialize)this.picInvalid3).BeginInit();
            ((ISupportInitialize)this.picInvalid2).BeginInit();
            ((ISupportInitialize)this.picInvalid1).BeginInit();
            ((ISupportInitialize)this.picIcon).BeginInit();
            this.SuspendLayout();
            // 
            // lblSeperator
            // 
            this.lblSeperator.BackColor = Color.FromArgb(238, 238, 238);
            this.lblSeperator.Location = new Point(13, 182);
            this.lblSeperator.Name = "lblSeperator";
            this.lblSeperator.Size = new Size(650, 1);
            this.lblSeperator.TabIndex = 2;
            // 
            // lblBenefitTitle
            // 
            this.lblBenefitTitle.ForeColor = Color.FromArgb(62, 159, 167);
            this.lblBenefitTitle.Location = new Point(17, 195);
            this.lblBenefitTitle.Name = "lblBenefitTitle";
            this.lblBenefitTitle.Size = new Size(633, 30);
            this.lblBenefitTitle.TabIndex = 3;
            this.lblBenefitTitle.Text = "Note";
            // 
            // lblBenefit1
            // 
            this.lblBenefit1.Location = new Point(41, 228);
            this.lblBenefit1.Name = "lblBenefit1";
            this.lblBenefit1.Size = new Size(608, 24);
            this.lblBenefit1.TabIndex = 4;
            this.lblBenefit1.Text = "tip";
            // 
            // lblBenefit2
            // 
            this.lblBenefit2.Location = new Point(41, 256);
            this.lblBenefit2.Name = "lblBenefit2";
            this.lblBenefit2.Size = new Size(608, 24);
            this.lblBenefit2.TabIndex = 5;
            this.lblBenefit2.Text = "tip";
            // 
            // lblBenefit3
            // 
            this.lblBenefit3.Location = new Point(41, 283);
            this.lblBenefit3.Name = "lblBenefit3";
            this.lblBenefit3.Size = new Size(608, 24);
            this.lblBenefit3.TabIndex = 6;
            this.lblBenefit3.Text = "tip";
            // 
            // lblBenefit4
            // 
            this.lblBenefit4.Location = new Point(41, 312);
            this.lblBenefit4.Name = "lblBenefit4";
            this.lblBenefit4.Size = new Size(608, 24);
            this.lblBenefit4.TabIndex = 7;
            this.lblBenefit4.Text = "tip";
            // 
            // lblBenefit5
            // 
            this.lblBenefit5.Location = new Point(41, 340);
            this.lblBenefit5.Name = "lblBenefit5";
            this.lblBenefit5.Size = new Size(608, 24);
            this.lblBenefit5.TabIndex = 8;
            this.lblBenefit5.Text = "tip";
            // 
            // btnRegister
            // 
            this.btnRegister.AutoWidth = false;
            this.btnRegister.ColorStyle = RoundButton2.ColorStyles.CobaltBlue;
            this.btnRegister.CustomText = "Register";
            this.btnRegister.Font = new Font("Microsoft YaHei UI", 9F);
            this.btnRegister.HoverImage = null;
            this.btnRegister.Location = new Point(268, 24);
            this.btnRegister.Name = "btnRegister";
            this.btnRegister.NormalImage = null;
            this.btnRegister.Size = new Size(116, 24);
            this.btnRegister.Solid = true;
            this.btnRegister.TabIndex = 0;
            this.btnRegister.Click += new EventHandler(this.btnRegister_Click);
            // 
            // btnPurchase
            // 
            this.btnPurchase.AutoWidth = false;
            this.btnPurchase.ColorStyle = RoundButton2.ColorStyles.Green;
            this.btnPurchase.CustomText = "Order now";
            this.btnPurchase.Font = new Font("Microsoft YaHei UI", 9F);
            this.btnPurchase.HoverImage = null;
            this.btnPurchase.Location = new Point(402, 24);
            this.btnPurchase.Name = "btnPurchase";
            this.btnPurchase.NormalImage = null;
            this.btnPurchase.Size = new Size(116, 24);
            this.btnPurchase.Solid = true;
            this.btnPurchase.TabIndex = 10;
            this.btnPurchase.Click += new EventHandler(this.btnPurchase_Click);
            // 
            // btnEvaluate
            // 
            this.btnEvaluate.AutoWidth = false;
            this.btnEvaluate.CustomText = "Evaluate";
            this.btnEvaluate.DialogResult = DialogResult.Cancel;
            this.btnEvaluate.Font = new Font("Microsoft YaHei UI", 9F);
            this.btnEvaluate.HoverImage = null;
            this.btnEvaluate.Location = new Point(536, 24);
            this.btnEvaluate.Name = "btnEvaluate";
            this.btnEvaluate.NormalImage = null;
            this.btnEvaluate.Size = new Size(116, 24);
            this.btnEvaluate.TabIndex = 11;
            this.btnEvaluate.Click += new EventHandler(this.btnEvaluate_Click);
            // 
            // picTick1
            // 
            this.picTick1.Location = new Point(27, 232);
            this.picTick1.Name = "picTick1";
            this.picTick1.Size = new Size(12, 12);
            this.picTick1.SizeMode = PictureBoxSizeMode.StretchImage;
            this.picTick1.TabIndex = 12;
            this.picTick1.TabStop = false;
            // 
            // picTick2
            // 
            this.picTick2.Location = new Point(27, 260);
            this.picTick2.Name = "picTick2";
            this.picTick2.Size = new Size(12, 12);
            this.picTick2.SizeMode = PictureBoxSizeMode.StretchImage;
            this.picTick2.TabIndex = 13;
            this.picTick2.TabStop = false;
            // 
            // picTick3
            // 
            this.picTick3.Location = new Point(27, 288);
            this.picTick3.Name = "picTick3";
            this.picTick3.Size = new Size(12, 12);
            this.picTick3.SizeMode = PictureBoxSizeMode.StretchImage;
            this.picTick3.TabIndex = 14;
            this.picTick3.TabStop = false;
            // 
            // picTick4
            // 
            this.picTick4.Location = new Point(27, 316);
            this.picTick4.Name = "picTick4";
            this.picTick4.Size = new Size(12, 12);
            this.picTick4.SizeMode = PictureBoxSizeMode.StretchImage;
            this.picTick4.TabIndex = 15;
            this.picTick4.TabStop = false;
            // 
            // picTick5
            // 
            this.picTick5.Location = new Point(27, 344);
            this.picTick5.Name = "picTick5";
            this.picTick5.Size = new Size(12, 12);
            this.picTick5.SizeMode = PictureBoxSizeMode.StretchImage;
            this.picTick5.TabIndex = 16;
            this.picTick5.TabStop = false;
            // 
            // pnlBottom
            // 
            this.pnlBottom.Controls.Add(this.btnEvaluate);
            this.pnlBottom.Controls.Add(this.btnPurchase);
            this.pnlBottom.Controls.Add(this.btnRegister);
            this.pnlBottom.Dock = DockStyle.Bottom;
            this.pnlBottom.Location = new Point(0, 414);
            this.pnlBottom.Name = "pnlBottom";
            this.pnlBottom.Size = new Size(674, 72);
            this.pnlBottom.TabIndex = 17;
            // 
            // pnlContent
            // 
            this.pnlContent.Controls.Add(this.picInvalid4);
            this.pnlContent.Controls.Add(this.picInvalid3);
            this.pnlContent.Controls.Add(this.picInvalid2);
            this.pnlContent.Controls.Add(this.picInvalid1);
            this.pnlContent.Controls.Add(this.picIcon);
            this.pnlContent.Controls.Add(this.lblLimitations4);
            this.pnlContent.Controls.Add(this.lblLimitations3);
            this.pnlContent.Controls.Add(this.lblLimitations2);
            this.pnlContent.Controls.Add(this.lblLimitations1);
            this.pnlContent.Controls.Add(this.lblLimitationsTitle);
            this.pnlContent.Controls.Add(this.picTick5);
            this.pnlContent.Controls.Add(this.picTick4);
            this.pnlContent.Controls.Add(this.picTick3);
            this.pnlContent.Controls.Add(this.picTick2);
            this.pnlContent.Controls.Add(this.picTick1);
            this.pnlContent.Controls.Add(this.lblBenefit5);
            this.pnlContent.Controls.Add(this.lblBenefit4);
            this.pnlContent.Controls.Add(this.lblBenefit3);
            this.pnlContent.Controls.Add(this.lblBenefit2);
            this.pnlContent.Controls.Add(this.lblBenefit1);
            this.pnlContent.Controls.Add(this.lblBenefitTitle);
            this.pnlContent.Controls.Add(this.lblSeperator);
            this.pnlContent.Dock = DockStyle.Fill;
            this.pnlContent.Location = new Point(0, 36);
            this.pnlContent.Name = "pnlContent";
            this.pnlContent.Size = new Size(674, 378);
            this.pnlContent.TabIndex = 18;
            // 
            // picInvalid4
            // 
            this.picInvalid4.Location = new Point(202, 147);
            this.picInvalid4.Name = "picInvalid4";
            this.picInvalid4.Size = new Size(11, 11);
            this.picInvalid4.SizeMode = PictureBoxSizeMode.StretchImage;
            this.picInvalid4.TabIndex = 26;
            this.picInvalid4.TabStop = false;
            // 
            // picInvalid3
            // 
            this.picInvalid3.Location = new Point(202, 121);
            this.picInvalid3.Name = "picInvalid3";
            this.picInvalid3.Size = new Size(11, 11);
            this.picInvalid3.SizeMode = PictureBoxSizeMode.StretchImage;
            this.picInvalid3.TabIndex = 25;
            this.picInvalid3.TabStop = false;
            // 
            // picInvalid2
            // 
            this.picInvalid2.Location = new Point(202, 95);
            this.picInvalid2.Name = "picInvalid2";
            this.picInvalid2.Size = new Size(11, 11);
            this.picInvalid2.SizeMode = PictureBoxSizeMode.StretchImage;
            this.picInvalid2.TabIndex = 24;
            this.picInvalid2.TabStop = false;
            // 
            // picInvalid1
            // 
            this.picInvalid1.Location = new Point(202, 69);
            this.picInvalid1.Name = "picInvalid1";
            this.picInvalid1.Size = new Size(11, 11);
            this.picInvalid1.SizeMode = PictureBoxSizeMode.StretchImage;
            this.picInvalid1.TabIndex = 23;
            this.picInvalid1.TabStop = false;
            // 
            // picIcon
            // 
            this.picIcon.Location = new Point(52, 36);
            this.picIcon.Name = "picIcon";
            this.picIcon.Size = new Size(98, 98);
            this.picIcon.SizeMode = PictureBoxSizeMode.Zoom;
            this.picIcon.TabIndex = 22;
            this.picIcon.TabStop = false;
            // 
            // lblLimitations4
            // 
            this.lblLimitations4.Location = new Point(220, 143);
            this.lblLimitations4.Name = "lblLimitations4";
            this.lblLimitations4.Size = new Size(440, 24);
            this.lblLimitations4.TabIndex = 21;
            this.lblLimitations4.Text = "tip";
            // 
            // lblLimitations3
            // 
            this.lblLimitations3.Location = new Point(220, 117);
            this.lblLimitations3.Name = "lblLimitations3";
            this.lblLimitations3.Size = new Size(440, 24);
            this.lblLimitations3.TabIndex = 20;
            this.lblLimitations3.Text = "tip";
            // 
            // lblLimitations2
            // 
            this.lblLimitations2.Location = new Point(220, 91);
            this.lblLimitations2.Name = "lblLimitations2";
            this.lblLimitations2.Size = new Size(440, 24);
            this.lblLimitations2.TabIndex = 19;
            this.lblLimitations2.Text = "tip";
            // 
            // lblLimitations1
            // 
            this.lblLimitations1.Location = new Point(220, 65);
            this.lblLimitations1.Name = "lblLimitations1";
            this.lblLimitations1.Size = new Size(440, 24);
            this.lblLimitations1.TabIndex = 18;
            this.lblLimitations1.Text = "tip";
            // 
            // lblLimitationsTitle
            // 
            this.lblLimitationsTitle.ForeColor = Color.FromArgb(62, 159, 167);
            this.lblLimitationsTitle.Location = new Point(198, 32);
            this.lblLimitationsTitle.Name = "lblLimitationsTitle";
            this.lblLimitationsTitle.Size = new Size(455, 30);
            this.lblLimitationsTitle.TabIndex = 17;
            this.lblLimitationsTitle.Text = "Note";
            // 
            // countDownTimer
            // 
            this.countDownTimer.Interval = 1000;
            this.countDownTimer.Tick += new EventHandler(this.countDownTimer_Tick);
            // 
            // TrialReminderForm
            // 
            this.AcceptButton = this.btnRegister;
            this.AutoScaleDimensions = new SizeF(96F, 96F);
            this.AutoScaleMode = AutoScaleMode.Dpi;
            this.BackColor = Color.White;
            this.CancelButton = this.btnEvaluate;
            this.ClientSize = new Size(674, 486);
            this.Controls.Add(this.pnlContent);
            this.Controls.Add(this.pnlBottom);
            this.Margin = new Padding(9);
            this.MaximumSize = new Size(3240, 2076);
            this.Name = "TrialReminderForm";
            this.StartPosition = FormStartPosition.CenterParent;
            this.Text = "TrialReminderForm";
            this.TopMost = true;
            ((ISupportInitialize)this.picTick1).EndInit();
            ((ISupportInitialize)this.picTick2).EndInit();
            ((ISupportInitialize)this.picTick3).EndInit();
            ((ISupportInitialize)this.picTick4).EndInit();
            ((ISupportInitialize)this.picTick5).EndInit();
            this.pnlBottom.ResumeLayout(false);
            this.pnlContent.ResumeLayout(false);
            ((ISupportInitialize)this.picInvalid4).EndInit();
            ((ISupportInitialize)this.picInvalid3).EndInit();
            ((ISupportInitialize)this.picInvalid2).EndInit();
            ((ISupportInitialize)this.picInvalid1).EndInit();
            ((ISupportInitialize)this.picIcon).EndInit();
            this.ResumeLayout(false);
        }
    }
}
