using System;
using System.Windows.Forms;
using Zenvitor.AudioRecorder.Controls;
using Zenvitor.CommUtilities;
namespace Zenvitor.AudioRecorder.Forms
{
    public partial class CloseActionForm : PopupFrameForm
    {
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        private System.Windows.Forms.RadioButton radioMinimize;
        private System.Windows.Forms.RadioButton radioExit;
        private System.Windows.Forms.CheckBox chkDoNoShow;
        private RoundButton2 btnCancel;
        private RoundButton2 btnOK;
        private System.Windows.Forms.PictureBox picIcon;
        private System.Windows.Forms.Panel pnlBottom;
        private bool originalCloseToTray;
        private bool originalExitConfirm;

        /// <summary>
        /// Constructor.
        /// </summary>
        public CloseActionForm()
        {
            InitializeComponent();

            picIcon.Image = Resource.ResMgr.Table.MessageBoxQuestion;
            btnOK.ColorStyle = RoundButton2.ColorStyles.Blue;

            BindEvents();
            OnLanguageChanged();
            Processors.LanguageProcessor.LanguageChanged += OnLanguageChanged;
            FormClosed += (sender, args) => Processors.LanguageProcessor.LanguageChanged -= OnLanguageChanged;
        }

        protected override void OnLoad(EventArgs e)
        {
            base.OnLoad(e);

            originalCloseToTray = AppConfig.AppCloseToTray;
            originalExitConfirm = AppConfig.AppExitConfirm;

            radioExit.Checked = !AppConfig.AppCloseToTray;
        }

        private void BindEvents()
        {
            chkDoNoShow.CheckedChanged += (sender, e) => { AppConfig.AppExitConfirm = !chkDoNoShow.Checked; };
            btnOK.Click += (sender, e) => { this.DialogResult = DialogResult.OK; };
            btnCancel.Click += (sender, e) => { this.DialogResult = DialogResult.Cancel; };
            radioExit.CheckedChanged += (sender, e) => { AppConfig.AppCloseToTray = !radioExit.Checked; };
            radioMinimize.CheckedChanged += (sender, e) => { AppConfig.AppCloseToTray = !radioExit.Checked; };
            this.FormClosed += (sender, e) =>
            {
                if (this.DialogResult != DialogResult.OK)
                {
                    AppConfig.AppCloseToTray = originalCloseToTray;
                    AppConfig.AppExitConfirm = originalExitConfirm;
                }
            };
        }

        private void OnLanguageChanged()
        {
            this.Text = App.Name;
            btnOK.CustomText = Lang.Get("OK");
            btnCancel.CustomText = Lang.Get("Cancel");
            chkDoNoShow.Text = Lang.Get("DonntAsk");
            radioMinimize.Text = Lang.Get("CloseActionMinimizeToSystemTray");
            radioExit.Text = Lang.Get("CloseActionExitProgram");
        }

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Windows Form Designer generated code

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.radioMinimize = new System.Windows.Forms.RadioButton();
            this.radioExit = new System.Windows.Forms.RadioButton();
            this.chkDoNoShow = new System.Windows.Forms.CheckBox();
            this.btnCancel = new Zenvitor.AudioRecorder.Controls.RoundButton2();
            this.btnOK = new Zenvitor.AudioRecorder.Controls.RoundButton2();
            this.picIcon = new System.Windows.Forms.PictureBox();
            this.pnlBottom = new System.Windows.Forms.Panel();
            ((System.ComponentModel.ISupportInitialize)(this.picIcon)).BeginInit();
            this.pnlBottom.SuspendLayout();
            this.SuspendLayout();
            // 
            // radioMinimize
            // 
            this.radioMinimize.Checked = true;
            this.radioMinimize.Location = new System.Drawing.Point(136, 66);
            this.radioMinimize.Name = "radioMinimize";
            this.radioMinimize.Size = new System.Drawing.Size(261, 29);
            this.radioMinimize.TabIndex = 0;
            this.radioMinimize.TabStop = true;
            this.radioMinimize.Text = "Minimize to system tray";
            this.radioMinimize.UseVisualStyleBackColor = true;
            // 
            // radioExit
            // 
            this.radioExit.Location = new System.Drawing.Point(136, 101);
            this.radioExit.Name = "radioExit";
            this.radioExit.Size = new System.Drawing.Size(261, 29);
            this.radioExit.TabIndex = 1;
            this.radioExit.TabStop = true;
            this.radioExit.Text = "Exit program";
            this.radioExit.UseVisualStyleBackColor = true;
            // 
            // chkDoNoShow
            // 
            this.chkDoNoShow.Location = new System.Drawing.Point(18, 8);
            this.chkDoNoShow.Name = "chkDoNoShow";
            this.chkDoNoShow.Size = new System.Drawing.Size(203, 26);
            this.chkDoNoShow.TabIndex = 2;
            this.chkDoNoShow.Text = "Don\'t ask me again";
            this.chkDoNoShow.UseVisualStyleBackColor = true;
            // 
            // btnCancel
            // 
            this.btnCancel.AutoWidth = false;
            this.btnCancel.CustomText = "Cancel";
            this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.btnCancel.Font = new System.Drawing.Font("微软雅黑", 9F);
            this.btnCancel.HoverImage = null;
            this.btnCancel.Location = new System.Drawing.Point(364, 9);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.NormalImage = null;
            this.btnCancel.Size = new System.Drawing.Size(100, 24);
            this.btnCancel.TabIndex = 3;
            // 
            // btnOK
            // 
            this.btnOK.AutoWidth = false;
            this.btnOK.CustomText = "OK";
            this.btnOK.Font = new System.Drawing.Font("微软雅黑", 9F);
            this.btnOK.HoverImage = null;
            this.btnOK.Location = new System.Drawing.Point(250, 9);
            this.btnOK.Name = "btnOK";
            this.btnOK.NormalImage = null;
            this.btnOK.Size = new System.Drawing.Size(100, 24);
            this.btnOK.TabIndex = 4;
            // 
            // picIcon
            // 
            this.picIcon.Location = new System.Drawing.Point(34, 70);
            this.picIcon.Name = "picIcon";
            this.picIcon.Size = new System.Drawing.Size(56, 56);
            this.picIcon.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom;
            this.picIcon.TabIndex = 5;
            this.picIcon.TabStop = false;
            // 
            // pnlBottom
            // 
            this.pnlBottom.Controls.Add(this.btnOK);
            this.pnlBottom.Controls.Add(this.btnCancel);
            this.pnlBottom.Controls.Add(this.chkDoNoShow);
            this.pnlBottom.Dock = System.Windows.Forms.DockStyle.Bottom;
            this.pnlBottom.Location = new System.Drawing.Point(0, 168);
            this.pnlBottom.Name = "pnlBottom";
            this.pnlBottom.Size = new System.Drawing.Size(480, 42);
            this.pnlBottom.TabIndex = 6;
            // 
            // CloseActionForm
            // 
            this.AcceptButton = this.btnOK;
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            this.CancelButton = this.btnCancel;
            this.ClientSize = new System.Drawing.Size(480, 210);
            this.Controls.Add(this.pnlBottom);
            this.Controls.Add(this.picIcon);
            this.Controls.Add(this.radioExit);
            this.Controls.Add(this.radioMinimize);
            this.Name = "CloseActionForm";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "Close Action";
            ((System.ComponentModel.ISupportInitialize)(this.picIcon)).EndInit();
            this.pnlBottom.ResumeLayout(false);
            this.ResumeLayout(false);

        }

        #endregion
    }
}
