/*
 * Lets the user choose the export format, quality and output folder, and turns them into the
 * export path in FilePath. OnLoad fills the two drop-downs and the folder label from AppConfig. OK
 * writes the chosen format and quality back to AppConfig before SetOutputFilePath reads them to
 * build the target name. The target is then either asked for in a save dialog or built silently
 * from the source file's title. Browse and open-folder act directly on AppConfig.EditorOutputDir,
 * so a folder picked here stays saved even when the dialog is cancelled.
 */
using System;
using System.Windows.Forms;

using Zenvitor.CommUtilities;
using Zenvitor.AudioEditor;
using Zenvitor.AudioRecorder.Controls;
using Zenvitor.AudioRecorder.Resource;
using Zenvitor.AudioRecorder.Processors;

namespace Zenvitor.AudioRecorder.Forms
{
    public class AudioExportForm : PopupFrameForm
    {
        private System.ComponentModel.IContainer components = null;
        private System.Windows.Forms.GroupBox gpbSettings;
        private CustomCheckBox chkAskFileName;
        private System.Windows.Forms.Label lblQuality;
        private CircleButton btnBrowse;
        private RoundDropDownList cboQuality;
        private System.Windows.Forms.Label lblFormat;
        private CircleButton btnOpenFolder;
        private RoundLabel lblExportFolder;
        private RoundDropDownList cboFormats;
        private System.Windows.Forms.Label lblDir;
        private RoundButton2 btnOK;
        private RoundButton2 btnCancel;

        /// <summary>
        /// Set by the caller to the source file's path before the dialog is shown; after OK it
        /// holds the export target, or the unchanged source path if building the target failed.
        /// </summary>
        public string FilePath { get; set; }

        public AudioExportForm()
        {
            InitializeComponent();
            LoadVisualStyles();
            OnLanguageChanged();
        }

        protected override void OnLoad(EventArgs e)
        {
            base.OnLoad(e);

            ComboBox combo = cboFormats.ComboBox;
            // The helper gets the saved format and "MP3" as a fallback, and its return value
            // replaces the saved setting.
            AppConfig.EditorOutputFormat = OptionsForm.LoadItemsWithFix<string>(ref combo, Editor.ExportFormats, AppConfig.EditorOutputFormat, "MP3", null, true);

            combo = cboQuality.ComboBox;
            // Display texts in the same order as Editor.ExportQualitys, so btnOK_Click can map
            // SelectedIndex straight back into that array.
            string[] qualitys = new string[] { Lang.Get("AudioQualityHigh"), Lang.Get("AudioQualityStandard"), Lang.Get("AudioQualityLow") };
            AppConfig.EditorOutputQuality = OptionsForm.LoadItemsWithFix<string>(ref combo, Editor.ExportQualitys, AppConfig.EditorOutputQuality, "Standard", qualitys, true);

            lblExportFolder.Text = AppConfig.EditorOutputDir;
            chkAskFileName.IsChecked = AppConfig.EditorExportAskFileName;
        }

        private void btnOK_Click(object sender, EventArgs e)
        {
            ComboBox combo = cboQuality.ComboBox;
            // An index of -1 (nothing selected) or one past the array leaves the saved setting
            // unchanged.
            if (combo.SelectedIndex >= 0 && combo.SelectedIndex < Editor.ExportQualitys.Length)
            {
                AppConfig.EditorOutputQuality = Editor.ExportQualitys[combo.SelectedIndex];
            }
            combo = cboFormats.ComboBox;
            if (combo.SelectedIndex >= 0 && combo.SelectedIndex < Editor.ExportFormats.Length)
            {
                AppConfig.EditorOutputFormat = Editor.ExportFormats[combo.SelectedIndex];
            }

            // The format must already be in AppConfig here, because SetOutputFilePath reads it for
            // the file extension.
            bool canceled = false;
            this.SetOutputFilePath(ref canceled);
            // A cancelled save dialog keeps the form open; the format and quality stay saved but
            // the ask-file-name choice is not.
            if (canceled)
            {
                return;
            }

            AppConfig.EditorExportAskFileName = chkAskFileName.IsChecked;
            DialogResult = System.Windows.Forms.DialogResult.OK;
        }

        private void btnCancel_Click(object sender, EventArgs e)
        {
            DialogResult = System.Windows.Forms.DialogResult.Cancel;
        }

        /// <summary>
        /// Opens the saved folder, not the label text, though Browse keeps the two equal.
        /// </summary>
        private void btnOpenFolder_RegionClick(object sender, EventArgs e)
        {
            FileDirectoryProcessor.OpenDirectory(AppConfig.EditorOutputDir, "");
        }

        private void btnBrowse_RegionClick(object sender, EventArgs e)
        {
            // 建立“浏览文件夹”对话框
            using (FolderBrowserDialog folderBrowser = new FolderBrowserDialog())
            {
                folderBrowser.Description = Lang.Get("SelectFolder");
                folderBrowser.ShowNewFolderButton = true;
                folderBrowser.RootFolder = Environment.SpecialFolder.Desktop;
                // SelectedPath is only preset when the saved folder still exists, otherwise the
                // browser starts at the Desktop root.
                if (System.IO.Directory.Exists(AppConfig.EditorOutputDir))
                {
                    folderBrowser.SelectedPath = AppConfig.EditorOutputDir;
                }
                if (folderBrowser.ShowDialog() == DialogResult.OK && !string.IsNullOrEmpty(folderBrowser.SelectedPath))
                {
                    AppConfig.EditorOutputDir = folderBrowser.SelectedPath;
                    lblExportFolder.Text = AppConfig.EditorOutputDir;
                }
            }
        }

        /// <summary>
        /// Splits FilePath into folder, name, title and extension; only the title is used, so the
        /// new name always takes the chosen format's extension.
        /// </summary>
        private void SetOutputFilePath(ref bool canceled)
        {
            string file = this.FilePath;
            string originalDir, originalFileName;
            FileDirectoryProcessor.GetFileDirAndName(file, out originalDir, out originalFileName);
            string fileTitle, fileExt;
            FileDirectoryProcessor.GetFileTitleAndExt(originalFileName, out fileTitle, out fileExt);

            if (chkAskFileName.IsChecked)
            {
                // The save dialog writes FilePath itself when the user accepts.
                if (!this.UserInputFilePath(fileTitle))
                {
                    canceled = true;
                }
            }
            else
            {
                try
                {
                    // Example: title "take1", format "MP3" and folder "D:\out" give
                    // "D:\out\take1.mp3".
                    string filename = string.Format("{0}.{1}", fileTitle, AppConfig.EditorOutputFormat.ToLower());
                    this.FilePath = System.IO.Path.Combine(lblExportFolder.Text, filename);
                }
                catch
                {
                    // Any failure while building the path keeps the source path instead of
                    // throwing out of the OK handler.
                    this.FilePath = file;
                }
            }
        }

        /// <summary>
        /// Returns true and sets FilePath only when the user accepts; closing the dialog returns
        /// false.
        /// </summary>
        private bool UserInputFilePath(string title)
        {
            using (SaveFileDialog dlg = new SaveFileDialog())
            {
                dlg.RestoreDirectory = true;
                dlg.OverwritePrompt = true;
                dlg.CheckPathExists = false;
                dlg.FileName = title;
                dlg.AddExtension = true;
                dlg.SupportMultiDottedExtensions = true;
                // A single filter entry for the chosen format, e.g. "MP3|*.mp3".
                dlg.Filter = string.Format("{0}|*.{1}", AppConfig.EditorOutputFormat, AppConfig.EditorOutputFormat.ToLower());
                dlg.FilterIndex = 0;
                dlg.InitialDirectory = lblExportFolder.Text;
                if (dlg.ShowDialog(this) == DialogResult.OK)
                {
                    this.FilePath = dlg.FileName;
                    return true;
                }
            }
            return false;
        }

        private void LoadVisualStyles()
        {
            this.btnOK.ColorStyle = RoundButton2.ColorStyles.Blue;

            btnBrowse.SetImages(ResMgr.Table.SelectFolderBtnNormal, ResMgr.Table.SelectFolderBtnHover, ResMgr.Table.SetlectFolderBtnDown);

            btnOpenFolder.SetImages(ResMgr.Table.OpenFolderBtnNormal, ResMgr.Table.OpenFolderBtnHover, ResMgr.Table.OpenFolderBtnDown);
        }

        private void UpdateLayout()
        {
            this.SuspendLayout();

            lblFormat.Size = lblDir.Size = lblQuality.Size = DpiProcessor.GetScaledSize(92, 24);
            // Centres each control on its label's row: a 24-pixel label and a 26-pixel drop-down
            // give the drop-down a top one pixel above the label's, since (24 - 26) / 2 is -1.
            cboFormats.Top = lblFormat.Top + (lblFormat.Height - cboFormats.Height) / 2;
            cboQuality.Top = lblQuality.Top + (lblQuality.Height - cboQuality.Height) / 2;
            lblExportFolder.Top = lblDir.Top + (lblDir.Height - lblExportFolder.Height) / 2;
            btnBrowse.Size = btnBrowse.ImageSize = btnOpenFolder.Size = btnOpenFolder.ImageSize = DpiProcessor.GetScaledSize(20, 20);

            this.ResumeLayout();
        }

        /// <summary>
        /// Called from the constructor after the controls exist; it ends with UpdateLayout so sizes
        /// are recalculated for the new texts.
        /// </summary>
        private void OnLanguageChanged()
        {
            this.Text = Lang.Get("EditorTitle");

            lblFormat.Text = Lang.Get("Format");
            lblQuality.Text = Lang.Get("AudioQuality");
            lblDir.Text = Lang.Get("OutputDirectory");

            chkAskFileName.CustomText = Lang.Get("ExportAskforFilename");
            btnBrowse.ToolTipText = Lang.Get("ChooseFolder");
            btnOpenFolder.ToolTipText = Lang.Get("OpenFolder");
            btnOK.CustomText = Lang.Get("OK");
            btnCancel.CustomText = Lang.Get("Cancel");

            UpdateLayout();
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            this.gpbSettings = new System.Windows.Forms.GroupBox();
            this.chkAskFileName = new CustomCheckBox();
            this.lblQuality = new System.Windows.Forms.Label();
            this.btnBrowse = new CircleButton();
            this.cboQuality = new RoundDropDownList();
            this.lblFormat = new System.Windows.Forms.Label();
            this.btnOpenFolder = new CircleButton();
            this.lblExportFolder = new RoundLabel();
            this.cboFormats = new RoundDropDownList();
            this.lblDir = new System.Windows.Forms.Label();
            this.btnOK = new RoundButton2();
            this.btnCancel = new RoundButton2();
            this.gpbSettings.SuspendLayout();
            this.SuspendLayout();
            // 
            // gpbSettings
            // 
            this.gpbSettings.Controls.Add(this.chkAskFileName);
            this.gpbSettings.Controls.Add(this.lblQuality);
            this.gpbSettings.Controls.Add(this.btnBrowse);
            this.gpbSettings.Controls.Add(this.cboQuality);
            this.gpbSettings.Controls.Add(this.lblFormat);
            this.gpbSettings.Controls.Add(this.btnOpenFolder);
            this.gpbSettings.Controls.Add(this.lblExportFolder);
            this.gpbSettings.Controls.Add(this.cboFormats);
            this.gpbSettings.Controls.Add(this.lblDir);
            this.gpbSettings.Location = new System.Drawing.Point(20, 48);
            this.gpbSettings.Name = "gpbSettings";
            this.gpbSettings.Size = new System.Drawing.Size(500, 180);
            this.gpbSettings.TabIndex = 159;
            this.gpbSettings.TabStop = false;
            // 
            // chkAskFileName
            // 
            this.chkAskFileName.AutoSize = true;
            this.chkAskFileName.AutoWidth = true;
            this.chkAskFileName.BackColor = System.Drawing.Color.Transparent;
            this.chkAskFileName.CustomText = "Ask file name";
            this.chkAskFileName.IsChecked = false;
            this.chkAskFileName.Location = new System.Drawing.Point(120, 140);
            this.chkAskFileName.Name = "chkAskFileName";
            this.chkAskFileName.Size = new System.Drawing.Size(140, 21);
            this.chkAskFileName.TabIndex = 167;
            this.chkAskFileName.TooltipText = "";
            // 
            // lblQuality
            // 
            this.lblQuality.Location = new System.Drawing.Point(16, 60);
            this.lblQuality.Name = "lblQuality";
            this.lblQuality.Size = new System.Drawing.Size(92, 24);
            this.lblQuality.TabIndex = 166;
            this.lblQuality.Text = "Quality:";
            this.lblQuality.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // btnBrowse
            // 
            this.btnBrowse.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
            this.btnBrowse.BackColor = System.Drawing.Color.Transparent;
            this.btnBrowse.DownImage = null;
            this.btnBrowse.HoverImage = null;
            this.btnBrowse.ImageSize = new System.Drawing.Size(21, 21);
            this.btnBrowse.Location = new System.Drawing.Point(428, 101);
            this.btnBrowse.Name = "btnBrowse";
            this.btnBrowse.NormalImage = null;
            this.btnBrowse.Size = new System.Drawing.Size(20, 20);
            this.btnBrowse.TabIndex = 165;
            this.btnBrowse.ToolTipText = "";
            this.btnBrowse.RegionClick += new System.EventHandler(this.btnBrowse_RegionClick);
            // 
            // cboQuality
            // 
            this.cboQuality.Font = new System.Drawing.Font("Microsoft YaHei UI", 9F);
            this.cboQuality.Location = new System.Drawing.Point(120, 60);
            this.cboQuality.Name = "cboQuality";
            this.cboQuality.Size = new System.Drawing.Size(140, 26);
            this.cboQuality.TabIndex = 164;
            // 
            // lblFormat
            // 
            this.lblFormat.Location = new System.Drawing.Point(16, 20);
            this.lblFormat.Name = "lblFormat";
            this.lblFormat.Size = new System.Drawing.Size(92, 24);
            this.lblFormat.TabIndex = 160;
            this.lblFormat.Text = "Format:";
            this.lblFormat.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // btnOpenFolder
            // 
            this.btnOpenFolder.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
            this.btnOpenFolder.BackColor = System.Drawing.Color.Transparent;
            this.btnOpenFolder.DownImage = null;
            this.btnOpenFolder.HoverImage = null;
            this.btnOpenFolder.ImageSize = new System.Drawing.Size(21, 21);
            this.btnOpenFolder.Location = new System.Drawing.Point(460, 101);
            this.btnOpenFolder.Name = "btnOpenFolder";
            this.btnOpenFolder.NormalImage = null;
            this.btnOpenFolder.Size = new System.Drawing.Size(20, 20);
            this.btnOpenFolder.TabIndex = 163;
            this.btnOpenFolder.ToolTipText = "";
            this.btnOpenFolder.RegionClick += new System.EventHandler(this.btnOpenFolder_RegionClick);
            // 
            // lblExportFolder
            // 
            this.lblExportFolder.BackColor = System.Drawing.Color.White;
            this.lblExportFolder.Font = new System.Drawing.Font("Microsoft YaHei UI", 9F);
            this.lblExportFolder.Location = new System.Drawing.Point(120, 100);
            this.lblExportFolder.Name = "lblExportFolder";
            this.lblExportFolder.Size = new System.Drawing.Size(300, 23);
            this.lblExportFolder.TabIndex = 162;
            // 
            // cboFormats
            // 
            this.cboFormats.Font = new System.Drawing.Font("Microsoft YaHei UI", 9F);
            this.cboFormats.Location = new System.Drawing.Point(120, 20);
            this.cboFormats.Margin = new System.Windows.Forms.Padding(2, 3, 2, 3);
            this.cboFormats.Name = "cboFormats";
            this.cboFormats.Size = new System.Drawing.Size(140, 26);
            this.cboFormats.TabIndex = 159;
            // 
            // lblDir
            // 
            this.lblDir.Location = new System.Drawing.Point(16, 100);
            this.lblDir.Name = "lblDir";
            this.lblDir.Size = new System.Drawing.Size(92, 24);
            this.lblDir.TabIndex = 161;
            this.lblDir.Text = "Direcotry:";
            this.lblDir.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // btnOK
            // 
            this.btnOK.AutoWidth = false;
            this.btnOK.CustomText = "OK";
            this.btnOK.Font = new System.Drawing.Font("微软雅黑", 9F);
            this.btnOK.HoverImage = null;
            this.btnOK.Location = new System.Drawing.Point(276, 252);
            this.btnOK.Name = "btnOK";
            this.btnOK.NormalImage = null;
            this.btnOK.Size = new System.Drawing.Size(112, 24);
            this.btnOK.TabIndex = 160;
            this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
            // 
            // btnCancel
            // 
            this.btnCancel.AutoWidth = false;
            this.btnCancel.CustomText = "Cancel";
            this.btnCancel.Font = new System.Drawing.Font("微软雅黑", 9F);
            this.btnCancel.HoverImage = null;
            this.btnCancel.Location = new System.Drawing.Point(408, 252);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.NormalImage = null;
            this.btnCancel.Size = new System.Drawing.Size(112, 24);
            this.btnCancel.TabIndex = 161;
            this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
            // 
            // AudioExportForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            this.ClientSize = new System.Drawing.Size(540, 296);
            this.Controls.Add(this.btnCancel);
            this.Controls.Add(this.btnOK);
            this.Controls.Add(this.gpbSettings);
            this.Name = "AudioExportForm";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "AudioExportForm";
            this.gpbSettings.ResumeLayout(false);
            this.gpbSettings.PerformLayout();
            this.ResumeLayout(false);
        }
    }
}
