/*
 * The audio converter dialog, opened from the Tools menu and from the video-to-MP3 dialog. Files are
 * added to a list that shows each one's size and duration (part 007's MediaInfo, read on a worker
 * thread), and are converted one after another by one batch Converter into the chosen format and
 * quality, in AppConfig.ConvertOutputDir. The converter raises its events on its own thread; they
 * come back to the UI through SafeBeginInvokeCallback, with the event's values copied first, since
 * the converter reuses one event object. A file ffmpeg can't read shows the converter's error on its
 * row; Cancel stops the conversion and leaves the rows not done as stopped.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Threading;
using System.Windows.Forms;
using Zenvitor.AudioConverter;
using Zenvitor.AudioRecorder.Controls;
using Zenvitor.AudioRecorder.Processors;
using Zenvitor.CommUtilities;

using IL = log4net.ILog;
using IM = log4net.LogManager;

namespace Zenvitor.AudioRecorder.Forms
{
    public class ConvertorForm : PopupFrameForm
    {
        /// <summary>
        /// Index of the Process column, the fourth column added in InitializeComponent.
        /// </summary>
        private const int COL_PROCESS = 3;

        private IL log = IM.GetLogger(typeof(ConvertorForm));
        private ListView lvFiles;
        private RoundButton2 btnAdd;
        private RoundButton2 btnRemove;
        private ComboBox cboFormat;
        private ComboBox cboQuality;
        private TextBox txtOutputDir;
        private Button btnBrowse;
        private Button btnOpenFolder;
        private ProgressBar pgbTotal;
        private Label lblStatus;
        private RoundButton2 btnConvert;
        private RoundButton2 btnCancel;
        private RoundButton2 btnClose;

        /// <summary>
        /// Non-null while a conversion runs; Cancel and closing stop it.
        /// </summary>
        private Converter convertor = null;
        /// <summary>
        /// Set by StopConvert. It decides whether an error event marks a row stopped or failed, and
        /// what OnConvertFinished shows.
        /// </summary>
        private bool cancelled = false;
        /// <summary>
        /// doneCount counts COMPLETED and ERROR events. totalCount is the number of files at the
        /// start. The run ends when doneCount reaches totalCount.
        /// </summary>
        private int doneCount = 0;
        private int totalCount = 0;
        /// <summary>
        /// The paths of failed files, listed in the status when a run ends without Cancel.
        /// </summary>
        private List<string> failedFiles = new List<string>();

        public ConvertorForm()
        {
            // InitializeComponent must run before OnLanguageChanged and LoadConfigs touch its
            // controls.
            InitializeComponent();
            OnLanguageChanged();
            LoadConfigs();
        }

        /// <summary>
        /// Reads the media info of the files on a worker thread and adds a row for each existing file
        /// not yet in the list. A file that is not audio is added too: converting it gives the
        /// converter's error.
        /// </summary>
        public void AddFiles(string[] files)
        {
            if (files == null || files.Length == 0)
            {
                return;
            }

            // Add stays disabled while the worker reads, so a second batch cannot be read at the
            // same time. The callback enables it again unless a conversion is running.
            btnAdd.Enabled = false;
            Thread thread = new Thread(new ThreadStart(() =>
            {
                List<MediaInfo> infos = new List<MediaInfo>();
                foreach (string file in files)
                {
                    // A file with no media info gets no row; it is only logged.
                    MediaInfo info = MediaInfo.GetInfo(file);
                    if (info != null)
                    {
                        infos.Add(info);
                    }
                    else
                    {
                        log.ErrorFormat("Failed to get media info for file, {0}.", file);
                    }
                }

                // Rows are added on the UI thread. The worker only fills its own infos list.
                SafeBeginInvokeCallback(() =>
                {
                    foreach (MediaInfo info in infos)
                    {
                        AddRow(info);
                    }
                    btnAdd.Enabled = convertor == null;
                    UpdateButtons();
                });
            }));
            // As a background thread, an unfinished read does not keep the process alive.
            thread.IsBackground = true;
            thread.Start();
        }

        private void AddRow(MediaInfo info)
        {
            foreach (ListViewItem existed in lvFiles.Items)
            {
                // Paths are compared with ordinal, case-sensitive ==. The same file reached
                // through a path with different letter case is added twice.
                if (((MediaInfo)existed.Tag).FileName == info.FileName)
                {
                    return;
                }
            }

            ListViewItem item = new ListViewItem(new string[] { Path.GetFileName(info.FileName), info.SizeString, info.DurationString, "" });
            // The row shows only the file name, so the tooltip carries the full path that FindRow
            // and conversion use.
            item.ToolTipText = info.FileName;
            item.Tag = info;
            lvFiles.Items.Add(item);
        }

        private void LoadConfigs()
        {
            OptionsForm.LoadItemsWithFix<string>(ref cboFormat, Converter.OutputFormats, "MP3", "MP3", null, true);
            // The captions line up index for index with Converter.OutputQuality and enumOutputQuality.
            string[] langs = new string[] { Lang.Get("AudioQualityHigh", false), Lang.Get("AudioQualityStandard", false), Lang.Get("AudioQualityLow", false) };
            OptionsForm.LoadItemsWithFix<string>(ref cboQuality, Converter.OutputQuality, "Standard", "Standard", langs, true);
            txtOutputDir.Text = AppConfig.ConvertOutputDir;
        }

        #region control events
        private void btnAdd_Click(object sender, EventArgs e)
        {
            AddFiles(Converter.GetLocalFiles(Lang.Get("AllSupportedFormats")));
        }

        private void btnRemove_Click(object sender, EventArgs e)
        {
            // Rows are removed from the highest selected index down, so the indices still to
            // remove stay valid. With rows 1 and 3 selected, row 3 goes first and row 1 has not
            // moved.
            for (int i = lvFiles.SelectedIndices.Count - 1; i >= 0; --i)
            {
                lvFiles.Items.RemoveAt(lvFiles.SelectedIndices[i]);
            }
            UpdateButtons();
        }

        private void btnBrowse_Click(object sender, EventArgs e)
        {
            using (FolderBrowserDialog dialog = new FolderBrowserDialog())
            {
                dialog.Description = Lang.Get("SelectFolder");
                dialog.ShowNewFolderButton = true;
                if (Directory.Exists(txtOutputDir.Text))
                {
                    dialog.SelectedPath = txtOutputDir.Text;
                }
                if (dialog.ShowDialog(this) == DialogResult.OK && !string.IsNullOrEmpty(dialog.SelectedPath))
                {
                    // Unlike the ripper dialog, the chosen folder is stored in AppConfig and saved
                    // at once.
                    txtOutputDir.Text = AppConfig.ConvertOutputDir = dialog.SelectedPath;
                    AppConfig.SaveConfigs();
                }
            }
        }

        private void btnOpenFolder_Click(object sender, EventArgs e)
        {
            FileDirectoryProcessor.OpenDirectory(txtOutputDir.Text, "");
        }

        /// <summary>
        /// Converts every listed file with one batch Converter; its events then drive the rows.
        /// </summary>
        private void btnConvert_Click(object sender, EventArgs e)
        {
            // Nothing happens with an empty list or while a run is active.
            if (lvFiles.Items.Count == 0 || convertor != null)
            {
                return;
            }

            List<string> files = new List<string>();
            foreach (ListViewItem item in lvFiles.Items)
            {
                files.Add(((MediaInfo)item.Tag).FileName);
                item.SubItems[COL_PROCESS].Text = "";
            }

            // An index of -1 (no selection) becomes 0, for both the format and the quality.
            string format = Converter.OutputFormats[Math.Max(0, cboFormat.SelectedIndex)];
            // The quality index is cast straight to enumOutputQuality, so the order of the combo's
            // items must match the enum.
            enumOutputQuality quality = (enumOutputQuality)Math.Max(0, cboQuality.SelectedIndex);
            try
            {
                convertor = new Converter(files.ToArray(), txtOutputDir.Text, format, quality, false, "");
            }
            catch (Exception ex)
            {
                log.ErrorFormat("Failed to create the converter, {0}, {1}.", txtOutputDir.Text, ex.Message);
                // Any failure to build the converter is shown as a missing output folder.
                // convertor stays null, so the dialog stays idle.
                lblStatus.Text = string.Format("{0}\n{1}", Lang.Get("OutputDirNotExists"), txtOutputDir.Text);
                return;
            }

            cancelled = false;
            doneCount = 0;
            totalCount = files.Count;
            failedFiles.Clear();
            pgbTotal.Value = 0;
            lblStatus.Text = Lang.Get("Converting");
            // Both handlers are attached before StartConvert, so no early event is missed.
            // UpdateButtons sees the non-null convertor and locks the controls before the run
            // starts.
            convertor.onConvertStateChanged += convertor_onConvertStateChanged;
            convertor.onConvertProgressChanged += convertor_onConvertProgressChanged;
            UpdateButtons();
            convertor.StartConvert();
        }

        private void btnCancel_Click(object sender, EventArgs e)
        {
            StopConvert();
        }

        private void btnClose_Click(object sender, EventArgs e)
        {
            Close();
        }

        protected override void OnFormClosing(FormClosingEventArgs e)
        {
            // When nothing is running, StopConvert does nothing.
            StopConvert();
            base.OnFormClosing(e);
        }
        #endregion

        #region converter events
        private void convertor_onConvertStateChanged(Converter sender, ConverterEventArgs e)
        {
            enumConvertState state = e.State;
            string file = e.FileName;
            SafeBeginInvokeCallback(() =>
            {
                // Events from a converter that is no longer current are dropped. After
                // OnConvertFinished sets convertor to null, that includes late events from the run
                // that just ended.
                if (sender != convertor)
                {
                    return;
                }

                ListViewItem item = FindRow(file);
                switch (state)
                {
                    case enumConvertState.STATE_COMPLETED:
                    case enumConvertState.STATE_ERROR:
                        // A file killed by Cancel ends in an error; it counts as stopped.
                        bool failed = state == enumConvertState.STATE_ERROR;
                        if (item != null)
                        {
                            item.SubItems[COL_PROCESS].Text = !failed ? "100%" : Lang.Get(cancelled ? "Stopped" : "Failed");
                        }
                        if (failed && !cancelled)
                        {
                            log.ErrorFormat("Convert error, {0}.", file);
                            failedFiles.Add(file);
                        }
                        // With 3 files the bar shows 33, then 66 (2*100/3). The third event calls
                        // OnConvertFinished, which sets 100.
                        if (++doneCount >= totalCount)
                        {
                            OnConvertFinished();
                        }
                        else
                        {
                            pgbTotal.Value = doneCount * 100 / totalCount;
                        }
                        break;

                    // A stop finishes the run at once, whatever doneCount is.
                    case enumConvertState.STATE_STOPPED:
                        OnConvertFinished();
                        break;
                }
            });
        }

        private void convertor_onConvertProgressChanged(Converter sender, ConverterEventArgs e)
        {
            string file = e.FileName;
            // The cast truncates the converter's progress, and the result is clamped to the range
            // ProgressBar accepts.
            int progress = Math.Max(0, Math.Min(100, (int)e.Progress));
            SafeBeginInvokeCallback(() =>
            {
                ListViewItem item = FindRow(file);
                // totalCount > 0 avoids dividing by zero when no run has set it.
                if (sender == convertor && item != null && totalCount > 0)
                {
                    item.SubItems[COL_PROCESS].Text = progress + "%";
                    // Overall progress counts the files done plus the current one. For example, 1
                    // of 4 done with the current file at 50% gives (100+50)/4 = 37.
                    pgbTotal.Value = Math.Min(100, (doneCount * 100 + progress) / totalCount);
                }
            });
        }
        #endregion

        private ListViewItem FindRow(string file)
        {
            foreach (ListViewItem item in lvFiles.Items)
            {
                // This returns the first match; AddRow keeps paths unique, so there is only one.
                if (((MediaInfo)item.Tag).FileName == file)
                {
                    return item;
                }
            }
            return null;
        }

        private void StopConvert()
        {
            if (convertor != null)
            {
                // cancelled is set before the stop request, so the error and stop events the stop
                // causes are shown as stopped. convertor is cleared later, by OnConvertFinished.
                cancelled = true;
                try
                {
                    convertor.StopConvert();
                }
                catch (Exception ex)
                {
                    // A failed stop request is only logged. The run stays active until its events
                    // end it.
                    log.ErrorFormat("Failed to stop converting, {0}.", ex.Message);
                }
            }
        }

        /// <summary>
        /// Ends a conversion: rows not done show stopped, the status tells the outcome.
        /// </summary>
        private void OnConvertFinished()
        {
            // Clearing convertor makes the sender checks drop later events from this converter and
            // lets UpdateButtons unlock the controls.
            convertor = null;
            foreach (ListViewItem item in lvFiles.Items)
            {
                // The cells are compared with the localized texts. Rows that are done or failed
                // keep their text; every other row, including one part way through, becomes
                // Stopped.
                if (cancelled && item.SubItems[COL_PROCESS].Text != "100%" && item.SubItems[COL_PROCESS].Text != Lang.Get("Failed"))
                {
                    item.SubItems[COL_PROCESS].Text = Lang.Get("Stopped");
                }
            }

            if (cancelled)
            {
                lblStatus.Text = Lang.Get("ConvertStopped");
            }
            else
            {
                pgbTotal.Value = 100;
                // The failed paths follow the ConvertFailed text, one per line.
                lblStatus.Text = failedFiles.Count > 0 ? string.Format("{0}\n{1}", Lang.Get("ConvertFailed"), string.Join("\n", failedFiles))
                                                       : Lang.Get("ConvertCompleted");
            }
            UpdateButtons();
        }

        private void UpdateButtons()
        {
            bool converting = convertor != null;
            btnAdd.Enabled = !converting;
            // Remove is enabled whenever there are rows; with no row selected, its loop removes
            // nothing.
            btnRemove.Enabled = !converting && lvFiles.Items.Count > 0;
            btnConvert.Enabled = !converting && lvFiles.Items.Count > 0;
            btnCancel.Enabled = converting;
            cboFormat.Enabled = cboQuality.Enabled = btnBrowse.Enabled = !converting;
        }

        private void OnLanguageChanged()
        {
            Text = Lang.Get("AudioConverter");
            lvFiles.Columns[0].Text = Lang.Get("File");
            lvFiles.Columns[1].Text = Lang.Get("Size");
            lvFiles.Columns[2].Text = Lang.Get("Duration");
            lvFiles.Columns[3].Text = Lang.Get("Process");
            btnAdd.CustomText = Lang.Get("Add");
            btnRemove.CustomText = Lang.Get("Remove");
            btnConvert.CustomText = Lang.Get("Convert");
            btnCancel.CustomText = Lang.Get("Cancel");
            btnClose.CustomText = Lang.Get("Close");
            btnBrowse.Text = Lang.Get("ChooseFolder");
            btnOpenFolder.Text = Lang.Get("OpenFolder");
        }

        #region Designer controls
        /// <summary>
        /// Add and Remove above the file list; format, quality, output folder, progress and status
        /// below it, then Convert, Cancel and Close.
        /// </summary>
        private void InitializeComponent()
        {
            this.SuspendLayout();
            this.lvFiles = new ListView() { Name = "lvFiles", Dock = DockStyle.Fill, View = View.Details, FullRowSelect = true, HideSelection = false, ShowItemToolTips = true };
            this.lvFiles.Columns.Add("File", DpiProcessor.GetScaledValue(300, ScaleXY.X));
            this.lvFiles.Columns.Add("Size", DpiProcessor.GetScaledValue(90, ScaleXY.X));
            this.lvFiles.Columns.Add("Duration", DpiProcessor.GetScaledValue(90, ScaleXY.X));
            this.lvFiles.Columns.Add("Process", DpiProcessor.GetScaledValue(110, ScaleXY.X));
            this.btnAdd = DialogLayout.NewButton("btnAdd", this.btnAdd_Click);
            this.btnRemove = DialogLayout.NewButton("btnRemove", this.btnRemove_Click);
            this.btnConvert = DialogLayout.NewButton("btnConvert", this.btnConvert_Click);
            this.btnConvert.ColorStyle = RoundButton2.ColorStyles.Blue;
            this.btnCancel = DialogLayout.NewButton("btnCancel", this.btnCancel_Click);
            this.btnClose = DialogLayout.NewButton("btnClose", this.btnClose_Click);
            this.cboFormat = new ComboBox() { Name = "cboFormat", DropDownStyle = ComboBoxStyle.DropDownList };
            this.cboQuality = new ComboBox() { Name = "cboQuality", DropDownStyle = ComboBoxStyle.DropDownList };
            this.txtOutputDir = new TextBox() { Name = "txtOutputDir", ReadOnly = true, Width = DpiProcessor.GetScaledValue(300, ScaleXY.X) };
            this.btnBrowse = new Button() { Name = "btnBrowse", AutoSize = true };
            this.btnBrowse.Click += new EventHandler(this.btnBrowse_Click);
            this.btnOpenFolder = new Button() { Name = "btnOpenFolder", AutoSize = true };
            this.btnOpenFolder.Click += new EventHandler(this.btnOpenFolder_Click);
            this.pgbTotal = new ProgressBar() { Name = "pgbTotal", Width = DpiProcessor.GetScaledValue(600, ScaleXY.X) };
            this.lblStatus = new Label() { Name = "lblStatus", AutoSize = true, MaximumSize = new Size(DpiProcessor.GetScaledValue(600, ScaleXY.X), 0) };

            var top = DialogLayout.NewRow(this.btnAdd, this.btnRemove);
            top.Dock = DockStyle.Top;
            var options = DialogLayout.NewOutputPanel(this.cboFormat, this.cboQuality, this.txtOutputDir, this.btnBrowse, this.btnOpenFolder, this.pgbTotal, this.lblStatus);
            var buttons = DialogLayout.NewButtonRow(this.btnClose, this.btnCancel, this.btnConvert);

            this.Controls.Add(this.lvFiles);
            this.Controls.Add(top);
            this.Controls.Add(options);
            this.Controls.Add(buttons);
            this.ClientSize = DpiProcessor.GetScaledSize(640, 480);
            this.StartPosition = FormStartPosition.CenterParent;
            this.Name = "ConvertorForm";
            this.ResumeLayout(false);
            UpdateButtons();
        }
        #endregion
    }
}
