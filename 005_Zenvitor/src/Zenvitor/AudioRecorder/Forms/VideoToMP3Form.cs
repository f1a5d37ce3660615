/*
 * Collects a video page URL, keeps the add button enabled only while the site combo box accepts
 * that URL, and lets the user pick an output format and quality. On OK it writes the chosen format
 * and quality back into AppConfig, then queues a DownTrack whose output path is built from those
 * settings. The constructor styles the controls and applies localized text before laying them out,
 * because layout depends on text widths. OnLoad then fills the site list and both combo boxes and
 * shows a grey example URL as a placeholder, which is cleared on focus and restored when the box
 * is left empty.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using Zenvitor.AudioRecorder.Controls;
using Zenvitor.AudioRecorder.Processors;
using Zenvitor.AudioRecorder.Resource;
using Zenvitor.CommUtilities;
using Zenvitor.SearchMusic;
using Zenvitor.MusicDownloader;
using Zenvitor.AudioRecorder.Data;

namespace Zenvitor.AudioRecorder.Forms
{
    public class VideoToMP3Form : PopupFrameForm
    {
        private System.ComponentModel.IContainer components;
        private Zenvitor.AudioRecorder.Controls.RoundButton2 btnCancel;
        private Zenvitor.AudioRecorder.Controls.RoundButton2 btnOK;
        private System.Windows.Forms.GroupBox gpbOutput;
        private System.Windows.Forms.Label lblQuality;
        private Zenvitor.AudioRecorder.Controls.RoundDropDownList cboQuality;
        private System.Windows.Forms.Label lblFormat;
        private Zenvitor.AudioRecorder.Controls.RoundDropDownList cboFormats;
        private System.Windows.Forms.Label lblUrl;
        private System.Windows.Forms.TextBox txtUrl;
        private System.Windows.Forms.LinkLabel lnkConvertLocal;
        private Zenvitor.AudioRecorder.Controls.VideoSiteComboBox cboSites;

        /// <summary>
        /// The placeholder is recognised by comparing text, so a typed URL that equals this
        /// localized example is treated as the placeholder.
        /// </summary>
        private string DefaultText
        {
            get
            {
                return Lang.Get("video2mp3ExampleUrl", false);
            }
        }

        /// <summary>
        /// Order matters: OnLanguageChanged ends in UpdateLayout, which sizes the link from its
        /// PreferredWidth, so the localized text must be set before layout runs.
        /// </summary>
        public VideoToMP3Form()
        {
            InitializeComponent();
            LoadVisualStyles();
            OnLanguageChanged();
        }

        #region
        protected override void OnLoad(EventArgs e)
        {
            base.OnLoad(e);

            LoadSites();
            LoadConfigs();
            // Assigning Text raises TextChanged, so btnOK.Enabled is recomputed for the
            // placeholder here rather than left at the designer's false.
            txtUrl.Text = DefaultText;
        }
        #endregion

        #region UI event handling
        private void txtUrl_TextChanged(object sender, EventArgs e)
        {
            // Runs on every edit, so the button follows the current text. An empty box or the
            // placeholder goes through the same check.
            btnOK.Enabled = cboSites.ValidateUrl(txtUrl.Text);
        }

        private void lnkConvertLocal_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
        {
            using (var f = new ConvertorForm())
            {
                f.ShowDialog(this);
            }
        }

        private void txtUrl_Enter(object sender, EventArgs e)
        {
            // Only the placeholder is cleared, so a URL the user already typed survives returning
            // focus to the box.
            if (txtUrl.Text == DefaultText)
            {
                txtUrl.ForeColor = Color.Black;
                txtUrl.Text = "";
            }
        }

        private void txtUrl_Leave(object sender, EventArgs e)
        {
            // An emptied box gets the placeholder back, and the next check turns it grey. Any
            // other text keeps the black colour set on Enter.
            if (txtUrl.Text == "")
            {
                txtUrl.Text = DefaultText;
            }

            if (txtUrl.Text == DefaultText)
            {
                txtUrl.ForeColor = Color.Gray;
            }
        }

        private void btnOK_Click(object sender, EventArgs e)
        {
            // Must run first: the output path below reads AppConfig.DownOutputFormat, so saving
            // afterwards would use the previous format. For example, selecting "MP3" gives a path
            // ending in ".mp3".
            SaveConfigs();

            // directly add into downloading list
            string outputFilePath = string.Format("{0}.{1}", System.IO.Path.Combine(AppConfig.DownOutputDir, 
                FileNameProcessor.GenerateFileName(FileNameRule.Datetime)), AppConfig.DownOutputFormat.ToLower());
            // The dialog closes by setting DialogResult only after the track is queued.
            DownloadProcessor.AddToDownload(new DownTrack(txtUrl.Text, outputFilePath), true);
            DialogResult = System.Windows.Forms.DialogResult.OK;
        }

        private void btnCancel_Click(object sender, EventArgs e)
        {
            DialogResult = System.Windows.Forms.DialogResult.Cancel;
        }
        #endregion

        private void LoadConfigs()
        {
            var comboBox = cboFormats.ComboBox;
            AppConfig.DownOutputFormat = OptionsForm.LoadItemsWithFix<string>(ref comboBox, Downloader.OutputFormats,
                AppConfig.DownOutputFormat, "MP3", null, true);

            comboBox = cboQuality.ComboBox;
            // The captions are listed high, standard, low. They must line up index for index with
            // Downloader.OutputQualities, because SaveConfigs maps SelectedIndex straight back
            // into that array.
            var langs = new string[] { Lang.Get("AudioQualityHigh", false), 
                                                    Lang.Get("AudioQualityStandard", false), 
                                                    Lang.Get("AudioQualityLow", false)};

            AppConfig.DownOutputQuality = OptionsForm.LoadItemsWithFix<string>(ref comboBox, Downloader.OutputQualities,
                AppConfig.DownOutputQuality, "Standard", langs, true);
        }

        private void SaveConfigs()
        {
            var comboBox = cboQuality.ComboBox;
            // SelectedIndex is -1 when nothing is selected. The range check then leaves the stored
            // setting unchanged instead of indexing out of bounds.
            if (comboBox.SelectedIndex >= 0 &&
                        comboBox.SelectedIndex < Downloader.OutputQualities.Length)
            {
                AppConfig.DownOutputQuality = Downloader.OutputQualities[comboBox.SelectedIndex];
            }

            comboBox = cboFormats.ComboBox;
            if (comboBox.SelectedIndex >= 0 &&
                        comboBox.SelectedIndex < Downloader.OutputFormats.Length)
            {
                AppConfig.DownOutputFormat = Downloader.OutputFormats[comboBox.SelectedIndex];
            }
        }

        private void LoadSites()
        {
            cboSites.LoadSites();
        }

        #region Layout and visual styles

        private void UpdateLayout()
        {
            // Layout is suspended so the many size and position changes below are applied in one
            // pass at ResumeLayout.
            this.SuspendLayout();
            // Update url label size
            lblUrl.Size = DpiProcessor.GetScaledSize(200, 24);

            // Update link width
            lnkConvertLocal.Width = lnkConvertLocal.PreferredWidth + DpiProcessor.GetScaledValue(8, ScaleXY.X);
            lnkConvertLocal.Height = DpiProcessor.GetScaledValue(24, ScaleXY.Y);

            // Update url site combobox
            cboSites.Top = txtUrl.Top + (txtUrl.PreferredHeight - cboSites.PreferredHeight) / 2;

            // Update label sizes
            lblFormat.Size = lblQuality.Size = DpiProcessor.GetScaledSize(120, 24);

            // Update formats and quality comboboxes
            cboFormats.Size = cboQuality.Size = DpiProcessor.GetScaledSize(320, 26);
            int margin = DpiProcessor.GetScaledValue(8, ScaleXY.X);
            cboFormats.Location = new Point(lblFormat.Right + margin, lblFormat.Top);
            cboQuality.Location = new Point(lblQuality.Right + margin, lblQuality.Top);

            // Update button width
            btnOK.UpdateWidth();
            // UpdateWidth first resizes the button to its localized caption. The button is then
            // placed a scaled 24 pixels to the left of Cancel, so a longer caption grows leftward.
            btnOK.Left = btnCancel.Left - DpiProcessor.GetScaledValue(24, ScaleXY.X) - btnOK.Width;
            this.ResumeLayout();
        }

        private void LoadVisualStyles()
        {
            btnOK.ColorStyle = RoundButton2.ColorStyles.Blue;
            
            lnkConvertLocal.LinkColor = lnkConvertLocal.ActiveLinkColor = lnkConvertLocal.VisitedLinkColor = 
                                    ResMgr.Table.ContentHighlightColor;
            cboFormats.ForeColor = cboQuality.ForeColor = gpbOutput.ForeColor = ResMgr.Table.ContentForeColor;
            
            this.txtUrl.ForeColor = Color.Gray;
        }

        private void OnLanguageChanged()
        {
            this.Text = Lang.Get("video2mp3Title", false);
            this.lnkConvertLocal.Text = Lang.Get("video2mp3ConvertLocalFile", false);
            this.lblFormat.Text = Lang.Get("Format", false);
            this.lblQuality.Text = Lang.Get("Quality", false);
            this.gpbOutput.Text = Lang.Get("Output", false);
            this.btnOK.CustomText = Lang.Get("AddToDownload", false);
            this.btnCancel.CustomText = Lang.Get("Cancel", false);

            UpdateLayout();
        }
        #endregion

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Creates and positions the controls at 96 DPI and wires the URL box and button handlers.
        /// btnOK starts disabled until a URL validates.
        /// </summary>
        private void InitializeComponent()
        {
            this.btnCancel = new Zenvitor.AudioRecorder.Controls.RoundButton2();
            this.btnOK = new Zenvitor.AudioRecorder.Controls.RoundButton2();
            this.gpbOutput = new System.Windows.Forms.GroupBox();
            this.lblQuality = new System.Windows.Forms.Label();
            this.cboQuality = new Zenvitor.AudioRecorder.Controls.RoundDropDownList();
            this.lblFormat = new System.Windows.Forms.Label();
            this.cboFormats = new Zenvitor.AudioRecorder.Controls.RoundDropDownList();
            this.lblUrl = new System.Windows.Forms.Label();
            this.txtUrl = new System.Windows.Forms.TextBox();
            this.lnkConvertLocal = new System.Windows.Forms.LinkLabel();
            this.cboSites = new Zenvitor.AudioRecorder.Controls.VideoSiteComboBox();
            this.gpbOutput.SuspendLayout();
            this.SuspendLayout();
            // 
            // btnCancel
            // 
            this.btnCancel.AutoWidth = false;
            this.btnCancel.CustomText = "Cancel";
            this.btnCancel.Font = new System.Drawing.Font("微软雅黑", 9F);
            this.btnCancel.HoverImage = null;
            this.btnCancel.Location = new System.Drawing.Point(448, 297);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.NormalImage = null;
            this.btnCancel.Size = new System.Drawing.Size(112, 24);
            this.btnCancel.TabIndex = 163;
            this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
            // 
            // btnOK
            // 
            this.btnOK.AutoWidth = false;
            this.btnOK.CustomText = "Add to download";
            this.btnOK.Enabled = false;
            this.btnOK.Font = new System.Drawing.Font("微软雅黑", 9F);
            this.btnOK.HoverImage = null;
            this.btnOK.Location = new System.Drawing.Point(265, 297);
            this.btnOK.Name = "btnOK";
            this.btnOK.NormalImage = null;
            this.btnOK.Size = new System.Drawing.Size(147, 24);
            this.btnOK.TabIndex = 162;
            this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
            // 
            // gpbOutput
            // 
            this.gpbOutput.Controls.Add(this.lblQuality);
            this.gpbOutput.Controls.Add(this.cboQuality);
            this.gpbOutput.Controls.Add(this.lblFormat);
            this.gpbOutput.Controls.Add(this.cboFormats);
            this.gpbOutput.Location = new System.Drawing.Point(20, 149);
            this.gpbOutput.Name = "gpbOutput";
            this.gpbOutput.Size = new System.Drawing.Size(540, 124);
            this.gpbOutput.TabIndex = 164;
            this.gpbOutput.TabStop = false;
            this.gpbOutput.Text = "Output";
            // 
            // lblQuality
            // 
            this.lblQuality.Location = new System.Drawing.Point(17, 76);
            this.lblQuality.Name = "lblQuality";
            this.lblQuality.Size = new System.Drawing.Size(120, 24);
            this.lblQuality.TabIndex = 170;
            this.lblQuality.Text = "Quality:";
            this.lblQuality.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // cboQuality
            // 
            this.cboQuality.Font = new System.Drawing.Font("Microsoft YaHei UI", 9F);
            this.cboQuality.Location = new System.Drawing.Point(165, 76);
            this.cboQuality.Margin = new System.Windows.Forms.Padding(2, 3, 2, 3);
            this.cboQuality.Name = "cboQuality";
            this.cboQuality.Size = new System.Drawing.Size(320, 26);
            this.cboQuality.TabIndex = 169;
            // 
            // lblFormat
            // 
            this.lblFormat.Location = new System.Drawing.Point(17, 31);
            this.lblFormat.Name = "lblFormat";
            this.lblFormat.Size = new System.Drawing.Size(120, 24);
            this.lblFormat.TabIndex = 168;
            this.lblFormat.Text = "Format:";
            this.lblFormat.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // cboFormats
            // 
            this.cboFormats.Font = new System.Drawing.Font("Microsoft YaHei UI", 9F);
            this.cboFormats.Location = new System.Drawing.Point(165, 31);
            this.cboFormats.Margin = new System.Windows.Forms.Padding(2, 3, 2, 3);
            this.cboFormats.Name = "cboFormats";
            this.cboFormats.Size = new System.Drawing.Size(320, 26);
            this.cboFormats.TabIndex = 167;
            // 
            // lblUrl
            // 
            this.lblUrl.Location = new System.Drawing.Point(20, 52);
            this.lblUrl.Name = "lblUrl";
            this.lblUrl.Size = new System.Drawing.Size(200, 24);
            this.lblUrl.TabIndex = 169;
            this.lblUrl.Text = "Url:";
            this.lblUrl.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // txtUrl
            // 
            this.txtUrl.Location = new System.Drawing.Point(20, 79);
            this.txtUrl.Name = "txtUrl";
            this.txtUrl.Size = new System.Drawing.Size(392, 23);
            this.txtUrl.TabIndex = 170;
            this.txtUrl.TextChanged += new System.EventHandler(this.txtUrl_TextChanged);
            this.txtUrl.Enter += new System.EventHandler(this.txtUrl_Enter);
            this.txtUrl.Leave += new System.EventHandler(this.txtUrl_Leave);
            // 
            // lnkConvertLocal
            // 
            this.lnkConvertLocal.Location = new System.Drawing.Point(20, 111);
            this.lnkConvertLocal.Name = "lnkConvertLocal";
            this.lnkConvertLocal.Size = new System.Drawing.Size(151, 24);
            this.lnkConvertLocal.TabIndex = 171;
            this.lnkConvertLocal.TabStop = true;
            this.lnkConvertLocal.Text = "Convert local video file";
            this.lnkConvertLocal.LinkClicked += new System.Windows.Forms.LinkLabelLinkClickedEventHandler(this.lnkConvertLocal_LinkClicked);
            // 
            // cboSites
            // 
            this.cboSites.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawVariable;
            this.cboSites.DropDownHeight = 200;
            this.cboSites.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboSites.DropDownWidth = 75;
            this.cboSites.FormattingEnabled = true;
            this.cboSites.IntegralHeight = false;
            this.cboSites.Location = new System.Drawing.Point(418, 79);
            this.cboSites.Name = "cboSites";
            this.cboSites.Size = new System.Drawing.Size(142, 24);
            this.cboSites.TabIndex = 172;
            // 
            // VideoToMP3Form
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            this.ClientSize = new System.Drawing.Size(580, 348);
            this.Controls.Add(this.cboSites);
            this.Controls.Add(this.lnkConvertLocal);
            this.Controls.Add(this.txtUrl);
            this.Controls.Add(this.lblUrl);
            this.Controls.Add(this.gpbOutput);
            this.Controls.Add(this.btnCancel);
            this.Controls.Add(this.btnOK);
            this.Name = "VideoToMP3Form";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "VideoToMP3Form";
            this.gpbOutput.ResumeLayout(false);
            this.ResumeLayout(false);
            this.PerformLayout();

        }

    }
}
