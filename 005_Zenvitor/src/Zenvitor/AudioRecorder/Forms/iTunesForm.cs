/*
 * Collects audio files into a grid, converts each selected one to MP3 and adds the result to the
 * iTunes library, with a progress cell on every row. ShowForm keeps a single modal instance alive.
 * OnLoad asks iTunes for its info on a worker thread and enables the controls only if that
 * succeeds. OnShown and the Add button read media info on worker threads too, and results return
 * through SafeInvokeCallback or SafeBeginInvokeCallback before any control is touched. Each row
 * keeps its MediaInfo in Tag, which Start, the track totals and the duplicate check all read. The
 * convertor field is shared between Transfer and Close so that Close can stop a running
 * conversion.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using System.Threading;

using Zenvitor.AudioRecorder.Controls;
using Zenvitor.AudioRecorder.Forms;
using Zenvitor.AudioRecorder.Processors;
using Zenvitor.AudioRecorder.Resource;
using Zenvitor.AudioRecorder.Resource.Configure;
using Zenvitor.AudioConverter;
using Zenvitor.CommUtilities;
using Zenvitor.iTunes;

using IL = log4net.ILog;
using IM = log4net.LogManager;

namespace Zenvitor.AudioRecorder.Forms
{
    public partial class iTunesForm : PopupFrameForm
    {
        /// <summary>
        /// Set only while ShowForm's modal loop runs; while it is non-null, a second call brings
        /// this dialog forward instead of opening another.
        /// </summary>
        private static iTunesForm showingInstance = null; // static showing convert form instance
        private IL log = IM.GetLogger(typeof(iTunesForm));
        /// <summary>
        /// Stays null until GetiTunesInfo's worker fills it, and stays null if iTunes is
        /// unavailable; ShowiTunesInfo disables the grid and every button while it is null.
        /// </summary>
        private iTunesInfo iTunesInfo = null;
        /// <summary>
        /// Non-null only while Transfer waits on a conversion, so btnClose_Click can stop it;
        /// Transfer sets it back to null once the wait ends.
        /// </summary>
        private Converter convertor = null;
        private bool transferring = false;
        private bool closeRequested = false;

        /// <summary>
        /// Blocks until the dialog closes, because both branches call ShowDialog. Files in
        /// filesToAdd are added before the dialog shows; AddFile skips null entries and paths
        /// already in the grid.
        /// </summary>
        public static void ShowForm(Form owner, List<MediaInfo> filesToAdd = null)
        {
            // singleton control
            if (showingInstance != null)
            {
                showingInstance.BringToFront();
                return;
            }

            // Exceptions from building or showing the dialog are swallowed, and the finally block
            // always clears showingInstance so the next call can open a fresh dialog.
            try
            {
                iTunesForm form = new iTunesForm();
                showingInstance = form;
                form.Owner = owner;

                if (filesToAdd != null)
                {
                    foreach (MediaInfo info in filesToAdd)
                    {
                        form.AddFile(info);
                    }

                    // Each AddFile refreshes only from its own new row, so the whole grid is
                    // refreshed once after the batch.
                    form.dgvTasks.RefreshFromIndex(0);
                }

                // A missing, hidden or minimized owner is not used as the parent; the dialog is
                // centered on the screen and shown without an owner argument.
                if (form.Owner == null || !form.Owner.Visible || form.Owner.WindowState == FormWindowState.Minimized)
                {
                    form.StartPosition = FormStartPosition.CenterScreen;
                    form.ShowDialog();
                }
                else
                {
                    form.StartPosition = FormStartPosition.CenterParent;
                    form.ShowDialog(owner);
                }
            }
            catch
            {
            }
            finally
            {
                showingInstance = null;
            }
        }

        /// <summary>
        /// Paths that AddPreAddFiles reads when the form is first shown, so it must be set before
        /// the Shown event; ShowForm never sets it.
        /// </summary>
        public List<string> PreAddFiles { get; set; }

        /// <summary>
        /// InitializeComponent must run first because the styling and language code write to the
        /// designer controls. OnLanguageChanged runs once for the current language and then again
        /// on every LanguageChanged event.
        /// </summary>
        public iTunesForm()
        {
            InitializeComponent();
            LoadVisualStyles();
            OnLanguageChanged();
            LanguageProcessor.LanguageChanged += OnLanguageChanged;
            FormClosed += (sender, args) => LanguageProcessor.LanguageChanged -= OnLanguageChanged;
        }

        /// <summary>
        /// Starts the iTunes query; the grid and Add button stay disabled, as the designer left
        /// them, until its callback runs.
        /// </summary>
        protected override void OnLoad(EventArgs e)
        {
            base.OnLoad(e);

            GetiTunesInfo();
        }

        protected override void OnShown(EventArgs e)
        {
            base.OnShown(e);

            // add files after show
            AddPreAddFiles();
        }

        #region control events
        /// <summary>
        /// The file picker runs on the UI thread and media info is read on a worker thread. btnAdd
        /// stays disabled until the callback re-enables it, so two adds never overlap. Picking
        /// nothing returns early and leaves the button as it was.
        /// </summary>
        private void btnAdd_Click(object sender, EventArgs e)
        {
            string[] files = Converter.GetLocalFiles(Lang.Get("AllSupportedFormats"));
            if (files == null || files.Length == 0)
            {
                return;
            }

            btnAdd.Enabled = false;

            Thread thread = new Thread(new ThreadStart(() =>
            {
                MediaInfo[] infos = Converter.GetMediaInfos(files);

                // If infos is null nothing is added, but the button is still re-enabled and the
                // totals are redrawn.
                SafeCallback callback = new SafeCallback(() =>
                {
                    if (infos != null)
                    {
                        foreach (MediaInfo info in infos)
                        {
                            AddFile(info);
                        }

                        // refresh all
                        dgvTasks.RefreshFromIndex(0);
                    }

                    btnAdd.Enabled = true;
                    ShowTransferTrackInfo();
                });

                SafeInvokeCallback(callback);
            }));

            thread.Start();
        }

        /// <summary>
        /// Walks the ordered indexes from the end, so each removal only shifts rows that are
        /// already gone. For rows 1 and 3, row 3 goes first and row 1 still has index 1.
        /// </summary>
        private void btnRemove_Click(object sender, EventArgs e)
        {
            List<int> selectedRows = dgvTasks.GetSelectedRowsIndexOrdered();
            if (selectedRows.Count == 0)
            {
                return;
            }

            for (int i = selectedRows.Count - 1; i >= 0; --i)
            {
                dgvTasks.Rows.RemoveAt(selectedRows[i]);
            }

            // Both buttons follow whether any row is left, not whether any row is still selected.
            btnRemove.Enabled = btnStart.Enabled = dgvTasks.RowCount > 0;
        }

        /// <summary>
        /// Runs the selected rows one at a time on the UI thread, and Transfer pumps messages while
        /// it converts. A missing source file is logged and skipped with its progress cell
        /// untouched. An exception is logged for that row only, so the loop moves on to the next
        /// row. The trial check can cancel before anything starts.
        /// </summary>
        private void btnStart_Click(object sender, EventArgs e)
        {
            if (!TrialReminderForm.WarnTrial(this))
            {
                return;
            }

            btnStart.Enabled = false;
            transferring = true;

            // add files to itunes
            List<int> selectedIndex = dgvTasks.GetSelectedRowsIndexOrdered();
            for (int i = 0; i < selectedIndex.Count; ++i)
            {
                if (closeRequested)
                {
                    break;
                }
                // Skips any index outside the current rows.
                if (selectedIndex[i] >= 0 && selectedIndex[i] < dgvTasks.RowCount)
                {
                    DataGridViewRow row = dgvTasks.Rows[selectedIndex[i]];
                    MediaInfo info = row.Tag as MediaInfo;
                    if (info != null)
                    {
                        if (!System.IO.File.Exists(info.FileName))
                        {
                            log.ErrorFormat("File not exist for adding to iTunes, {0}.", info.FileName);
                            continue;
                        }

                        try
                        {
                            Transfer(info, row);
                        }
                        catch (Exception ex)
                        {
                            log.ErrorFormat("Error in transfer, {0}, {1}.", info.FileName, ex.Message);
                        }
                    }
                }
            }

            transferring = false;
            // Start comes back only if rows are still selected when the loop ends.
            btnStart.Enabled = dgvTasks.SelectedRows.Count > 0;
        }

        /// <summary>
        /// Stops a running conversion before closing, and ignores any error from StopConvert so the
        /// close always goes ahead.
        /// </summary>
        private void btnClose_Click(object sender, EventArgs e)
        {
            closeRequested = true;
            if (convertor != null)
            {
                try
                {
                    convertor.StopConvert();
                }
                catch { }
            }

            this.Close();
        }

        /// <summary>
        /// Selection drives both the Start button and the track count and duration labels.
        /// </summary>
        private void dgvTasks_SelectionChanged(object sender, EventArgs e)
        {
            btnStart.Enabled = !transferring && dgvTasks.SelectedRows.Count > 0;
            ShowTransferTrackInfo();
        }
        #endregion

        /// <summary>
        /// Runs once from OnShown and loads PreAddFiles the same way Add loads picked files. Unlike
        /// the Add handler, it logs when no media info comes back and does not refresh from row 0.
        /// </summary>
        private void AddPreAddFiles()
        {
            if (PreAddFiles == null || PreAddFiles.Count == 0)
            {
                return;
            }

            btnAdd.Enabled = false;

            Thread thread = new Thread(new ThreadStart(() =>
            {
                MediaInfo[] infos = Converter.GetMediaInfos(PreAddFiles.ToArray());

                SafeCallback callback = new SafeCallback(() =>
                {
                    if (infos != null)
                    {
                        foreach (MediaInfo info in infos)
                        {
                            AddFile(info);
                        }

                        ShowTransferTrackInfo();
                    }
                    else
                    {
                        log.Error("Failed to get media info.");
                    }

                    btnAdd.Enabled = true;
                });

                SafeInvokeCallback(callback);
            }));

            thread.Start();
        }

        /// <summary>
        /// Marks the row's process cell (column 4) Processing and converts the source to MP3. It
        /// then waits in a message-pumping loop until a state event clears the converting flag, and
        /// calls iTunes.AddFile only after a completed conversion. A false result from AddFile
        /// marks the row Failed.
        /// </summary>
        private void Transfer(MediaInfo info, DataGridViewRow row)
        {
            if (info == null || row == null)
            {
                return;
            }

            // transfer
            UpdateProcess(row.Cells[4], DataGridViewProcessCell.CellStatus.Processing);

            if (NeedConverting(info))
            {
                log.InfoFormat("Convert file first, {0}.", info.FileName);

                // Both flags are captured by the event handlers: converting ends the wait loop,
                // and finished decides whether the output goes to iTunes.
                bool converting = true;
                bool finished = false;
                string outFile = GetTranerferedFileName(info.FileName);

                // convert to mp3
                convertor = new Converter(info.FileName, outFile, "MP3", enumOutputQuality.Standard, "");

                // register event handler
                convertor.onConvertStateChanged += delegate(Converter sender, ConverterEventArgs e)
                {
                    // States other than these three are ignored and the wait goes on.
                    switch (e.State)
                    {
                        case enumConvertState.STATE_ERROR:
                            converting = false;
                            log.ErrorFormat("Convert error, {0}.", e.FileName);
                            OnTransferFinished(info, row, true, true); // failed to transfer
                            break;

                        // notify is false here, so a stopped conversion marks the row Failed
                        // without a message box, unlike a conversion error.
                        case enumConvertState.STATE_STOPPED:
                            log.ErrorFormat("Convert stopped, {0}.", e.FileName);
                            OnTransferFinished(info, row, true, false); // failed to transfer
                            converting = false;
                            break;

                        case enumConvertState.STATE_COMPLETED:
                            log.InfoFormat("Convert completed, {0}.", e.FileName);
                            finished = true;
                            converting = false;
                            break;
                    }
                };

                // Each progress event queues a UI update that writes e.Progress, cast to int, as
                // the cell's percentage.
                convertor.onConvertProgressChanged += delegate(Converter sender, ConverterEventArgs e)
                {
                    SafeCallback callback = new SafeCallback(() =>
                    {
                        UpdateProcess(row.Cells[4], DataGridViewProcessCell.CellStatus.Processing, (int)e.Progress);
                    });
                    SafeInvokeCallback(callback);
                };

                // start to convert
                convertor.StartConvert();

                // wait until converting finished.
                while (converting)
                {
                    // Polls every 50 ms, and DoEvents lets queued UI work run meanwhile, including
                    // progress callbacks and the Close button, while this click handler is still
                    // on the stack.
                    Thread.Sleep(50);
                    Application.DoEvents();
                }
                // Cleared so Close no longer tries to stop a conversion that has ended.
                convertor = null;

                // Error and abort were already reported by the state handler, so only a completed
                // conversion goes on to iTunes.
                if (finished)
                {
                    // add converted file
                    OnTransferFinished(info, row, !iTunes.AddFile(outFile), true);
                }
            }
            else
            {
                // add file directly
                OnTransferFinished(info, row, !iTunes.AddFile(info.FileName), true);
            }
        }

        /// <summary>
        /// Returns true for every file, so Transfer always takes the conversion branch.
        /// </summary>
        private bool NeedConverting(MediaInfo info)
        {
            return true;   // always convert it.
        }

        /// <summary>
        /// The output is named after the source's file title with .mp3 added, inside
        /// AppConfig.ConvertOutputDir, whatever folder the source was in.
        /// </summary>
        private string GetTranerferedFileName(string file)
        {
            return System.IO.Path.Combine(AppConfig.ConvertOutputDir, FileDirectoryProcessor.GetFileTitle(file) + ".mp3");
        }

        /// <summary>
        /// errored picks Failed or Finished for the row's process cell. A failure is always logged,
        /// and notify only decides whether a message box is also shown. Marshalled through
        /// SafeInvokeCallback so converter event handlers can call it too.
        /// </summary>
        private void OnTransferFinished(MediaInfo info, DataGridViewRow row, bool errored, bool notify)
        {
            SafeCallback callback = new SafeCallback(() =>
            {
                if (row != null)
                {
                    UpdateProcess(row.Cells[4], errored ? DataGridViewProcessCell.CellStatus.Failed : DataGridViewProcessCell.CellStatus.Finished);
                }

                if (errored && info != null)
                {
                    log.ErrorFormat("Failed to add file to iTunes, {0}.", info.FileName);

                    if (notify)
                    {
                        MessageBoxForm.Show(this, string.Format("{0}:\n{1}", Lang.Get("TransferFailed"), info.FileName), Lang.Get("Error"), MessageBoxButtons.OK, MessageBoxIcon.Error);
                    }
                }
            });

            SafeInvokeCallback(callback);
        }

        /// <summary>
        /// Queries iTunes on a worker thread; if IsAvailable returns false, iTunesInfo stays null.
        /// The non-blocking callback shows the version, brings the form to the front and warns when
        /// no info was obtained.
        /// </summary>
        private void GetiTunesInfo()
        {
            iTunesInfo = null;
            Thread thread = new Thread(new ThreadStart(() =>
                {
                    if (iTunes.IsAvailable())
                    {
                        iTunesInfo = iTunes.GetInfo();
                        if (iTunesInfo == null)
                        {
                            log.ErrorFormat("Failed to get iTunes info.");
                        }
                    }

                    SafeCallback callback = new SafeCallback(() =>
                    {
                        ShowiTunesInfo();
                        this.BringToFront();
                        if (iTunesInfo == null)
                        {
                            MessageBoxForm.Show(this, Lang.Get("iTunesNotAvailable"), Lang.Get("iTunesTitle"), MessageBoxButtons.OK, MessageBoxIcon.Warning);
                        }
                    });

                    SafeBeginInvokeCallback(callback);
                }));
            thread.Start();
        }

        /// <summary>
        /// Also runs from OnLanguageChanged during construction, before the query finishes, so the
        /// null branch sets the first state. Non-null info enables only the grid and Add; Remove
        /// and Start stay tied to rows and selection.
        /// </summary>
        private void ShowiTunesInfo()
        {
            if (iTunesInfo == null)
            {
                lblVersion.Text = Lang.Get("iTunesVersion") + ": NA";
                dgvTasks.Enabled = btnAdd.Enabled = btnRemove.Enabled = btnStart.Enabled = false;
            }
            else
            {
                lblVersion.Text = string.Format("{0}: {1}", Lang.Get("iTunesVersion"), iTunesInfo.Version);
                dgvTasks.Enabled = btnAdd.Enabled = true;
            }

            // update layout anyway
            UpdateLayout();
        }

        /// <summary>
        /// Counts and sums only selected rows whose Tag holds a MediaInfo. Two selected tracks with
        /// Duration 90 and 75 give a count of 2 and a total of 165, which goes to
        /// TimeProcessor.SecondToFormattedTimeNoDay.
        /// </summary>
        private void ShowTransferTrackInfo()
        {
            int trackCount = 0;
            int totalDuration = 0;
            foreach (DataGridViewRow row in dgvTasks.SelectedRows)
            {
                MediaInfo info = row.Tag as MediaInfo;
                if (info != null)
                {
                    ++trackCount;
                    totalDuration += info.Duration;
                }
            }

            lblTracksCount.Text = string.Format("{0}: {1}", Lang.Get("iTunesTracksCount"), trackCount);
            lblTotalDuration.Text = string.Format("{0}: {1}", Lang.Get("iTunesTracksDuration"),
                TimeProcessor.SecondToFormattedTimeNoDay(totalDuration));
        }

        /// <summary>
        /// Returns false for a null or empty path, and logs and returns false when
        /// MediaInfo.GetInfo yields nothing.
        /// </summary>
        private bool AddFile(string file)
        {
            if (string.IsNullOrEmpty(file))
            {
                return false;
            }

            MediaInfo info = MediaInfo.GetInfo(file);
            if (info != null)
            {
                return AddFile(info);
            }
            else
            {
                log.ErrorFormat("Failed to get media info for file, {0}.", file);
            }

            return false;
        }

        /// <summary>
        /// Rejects a file whose FileName already matches a row with an exact, case-sensitive string
        /// comparison; the check scans every row, so cost grows with the list. The new row fills
        /// check, title, size and duration, and leaves the process column for UpdateProcess. It
        /// returns true only when a row was added.
        /// </summary>
        private bool AddFile(MediaInfo info)
        {
            if (info == null)
            {
                return false;
            }

            // check whether existed
            foreach (DataGridViewRow existedRow in dgvTasks.Rows)
            {
                MediaInfo existedInfo = existedRow.Tag as MediaInfo;
                if (existedInfo != null && existedInfo.FileName == info.FileName)
                {
                    return false;
                }
            }

            string fileDir, fileTitle;
            FileDirectoryProcessor.GetFileDirAndName(info.FileName, out fileDir, out fileTitle);

            int index = dgvTasks.Rows.Add(new DataGridViewCustomSelectRow());
            DataGridViewCustomSelectRow row = dgvTasks.Rows[index] as DataGridViewCustomSelectRow;
            row.Cells[0].Value = DataGridViewCustomCheckCell.CHECKED;
            row.Cells[1].Value = fileTitle;
            row.Cells[1].ToolTipText = info.FileName;
            row.Cells[2].Value = info.SizeString;
            row.Cells[3].Value = info.DurationString;
            row.Tag = info;
            // The design height of 46 is scaled for the current DPI on the vertical axis.
            row.Height = DpiProcessor.GetScaledValue(46, ScaleXY.Y);
            row.CustomCheckCellIndex = 0;            // only enable first check box
            // New rows start selected, so Start picks them up; selecting them also raises
            // SelectionChanged, which updates Start and the totals.
            row.Selected = true;
            dgvTasks.RefreshFromIndex(index);

            btnRemove.Enabled = true;
            return true;
        }

        /// <summary>
        /// Cells that are not a DataGridViewProcessCell are ignored. The default percent of -1
        /// leaves Percent unchanged, so a status-only update keeps the last percentage shown.
        /// </summary>
        private void UpdateProcess(DataGridViewCell cell, DataGridViewProcessCell.CellStatus status, int percent = -1)
        {
            DataGridViewProcessCell processCell = cell as DataGridViewProcessCell;
            if (processCell != null)
            {
                processCell.Status = status;
                if (percent >= 0)
                {
                    processCell.Percent = percent;
                }
            }
        }

        #region sync with language change
        /// <summary>
        /// Updates the window title, the header label, the column headers and the button captions,
        /// then redraws both info labels so their prefixes match the new language.
        /// </summary>
        private void OnLanguageChanged()
        {
            Text = lblTitle.Text = Lang.Get("iTunesTitle");
            colFile.HeaderText = Lang.Get("File");
            colSize.HeaderText = Lang.Get("Size");
            colDuration.HeaderText = Lang.Get("Duration");
            colProcess.HeaderText = Lang.Get("Process");
            btnAdd.CustomText = Lang.Get("Add");
            btnRemove.CustomText = Lang.Get("Remove");
            btnStart.CustomText = Lang.Get("Start");
            btnClose.CustomText = Lang.Get("Close");
            ShowTransferTrackInfo();
            ShowiTunesInfo();
        }
        #endregion

        #region visual
        /// <summary>
        /// Fonts and colors are set on the header labels only; the title uses the 16-point bold
        /// font, and the other three share one 12-point bold instance.
        /// </summary>
        private void LoadVisualStyles()
        {
            // for performance reason, don't set font for every control.
            lblTitle.Font = Fonts.Font16Bold;
            Font font12 = Fonts.Font12Bold;
            lblTotalDuration.Font = font12;
            lblVersion.Font = font12;
            lblTracksCount.Font = font12;

            // backcolor and forecolor
            this.BackColor = ResMgr.Table.MainWinHeaderBackColor;
            this.ForeColor = ResMgr.Table.ContentForeColor;

            pnlTop.BackColor = ResMgr.Table.ContentHighlightColor;

            Color headerForeColor = Color.White;
            lblTitle.ForeColor = headerForeColor;
            lblTotalDuration.ForeColor = headerForeColor;
            lblVersion.ForeColor = headerForeColor;
            lblTracksCount.ForeColor = headerForeColor;

            // logo
            piciTunesLogo.Image = ResMgr.Table.iTunesLogo;
            
            // images
            btnAdd.SetImage(ResMgr.Table.AddItunesNormal, ResMgr.Table.AddItunesHover);
            btnRemove.SetImage(ResMgr.Table.RemoveiTunesNormal, ResMgr.Table.RemoveiTunesHover);
            btnStart.ColorStyle = RoundButton2.ColorStyles.Blue;
            btnStart.SetImage(ResMgr.Table.StartiItunesNormal, ResMgr.Table.StartiItunesHover);
            btnClose.SetImage(ResMgr.Table.CloseiTunesNormal, ResMgr.Table.CloseiTunesHover);
        }

        /// <summary>
        /// Add and Remove line up from a left margin of 40 with a gap of 12, and Close and Start
        /// mirror them from the right edge, all scaled for DPI. At a scale of 1 with a client width
        /// of 1020 and 120-wide buttons, Close.Left is 1020-40-120=860 and Start.Left is
        /// 860-12-120=728.
        /// </summary>
        private void UpdateLayout()
        {
            // Layout is suspended so the size and position changes below cause a single layout
            // pass at ResumeLayout.
            this.SuspendLayout();

            dgvTasks.ColumnHeadersHeight = DpiProcessor.GetScaledValue(30, ScaleXY.Y);

            int ctrlLeftSpace = DpiProcessor.GetScaledValue(40, ScaleXY.X);
            int ctrlSpace = DpiProcessor.GetScaledValue(12, ScaleXY.X);

            // add/remove button group
            btnAdd.UpdateWidth();
            btnAdd.Left = ctrlLeftSpace;
            btnRemove.UpdateWidth();
            btnRemove.Left = btnAdd.Right + ctrlSpace;

            // start/close button group
            btnClose.UpdateWidth();
            btnClose.Left = this.ClientRectangle.Right - ctrlLeftSpace - btnClose.Width;
            btnStart.UpdateWidth();
            btnStart.Left = btnClose.Left - ctrlSpace - btnStart.Width;

            lblTitle.Size = DpiProcessor.GetScaledSize(388, 32);
            lblVersion.Size = DpiProcessor.GetScaledSize(172, 24);
            lblTracksCount.Size = DpiProcessor.GetScaledSize(152, 24);
            lblTotalDuration.Size = DpiProcessor.GetScaledSize(172, 24);

            this.ResumeLayout();
        }
        #endregion
    }
}
