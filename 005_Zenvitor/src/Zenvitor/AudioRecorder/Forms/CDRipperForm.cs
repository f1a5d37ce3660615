/*
 * The CD ripper dialog, opened from the Tools menu, over part 003's CDRipper. It lists the drives
 * with their state and, for a ready drive, the disc's tracks; the album info and the track titles
 * come from CDDB once the server list and then the album info arrive (CDRipper's events), and the
 * tracks are read again then. The checked tracks are ripped, one file each, to the chosen format and
 * quality into the output folder, with progress per track and for the whole rip; Cancel stops it.
 * CDRipper raises its events on the thread that first used it (this dialog's UI thread); they are
 * still passed through SafeBeginInvokeCallback, with the event's values copied first, since CDRipper
 * reuses one event object. CDRipper's events are shared, so the dialog unsubscribes when it closes.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Windows.Forms;
using Zenvitor.AudioRecorder.Controls;
using Zenvitor.AudioRecorder.Processors;
using Zenvitor.CDRipper;
using Zenvitor.CommUtilities;
using Ripper = Zenvitor.CDRipper.CDRipper;

using IL = log4net.ILog;
using IM = log4net.LogManager;

namespace Zenvitor.AudioRecorder.Forms
{
    public class CDRipperForm : PopupFrameForm
    {
        /// <summary>
        /// Index of the Process column. It is the fourth column added in InitializeComponent and
        /// the one OnLanguageChanged titles as Columns[3], so these must stay in step.
        /// </summary>
        private const int COL_PROCESS = 3;

        private IL log = IM.GetLogger(typeof(CDRipperForm));
        private ComboBox cboDrives;
        private Label lblState;
        private Label lblAlbum;
        private ListView lvTracks;
        private ComboBox cboFormat;
        private ComboBox cboQuality;
        private TextBox txtOutputDir;
        private Button btnBrowse;
        private Button btnOpenFolder;
        private ProgressBar pgbTotal;
        private Label lblStatus;
        private RoundButton2 btnRip;
        private RoundButton2 btnCancel;
        private RoundButton2 btnClose;

        /// <summary>
        /// The drive on show. Only ShowDevice sets it, from the drive combo, and it is null when no
        /// drive is selected. Status and CDDB events are matched to it by Index, so answers for any
        /// other drive are dropped.
        /// </summary>
        private DeviceInfo device = null;
        /// <summary>
        /// True from the Rip click until a Completed or Failed event arrives, or until StartRip
        /// throws. UpdateButtons reads it to lock the controls, the event handlers check it, and
        /// closing stops a rip while it is true.
        /// </summary>
        private bool ripping = false;
        /// <summary>
        /// Set when Cancel is clicked or the dialog closes during a rip, so the Completed event
        /// that ends the rip shows it as stopped rather than done.
        /// </summary>
        private bool cancelled = false;
        /// <summary>
        /// The track whose progress the last Ripping event showed. It is reset to 0 for each rip,
        /// and SetTrackProcess with an index that no row has changes nothing.
        /// </summary>
        private int lastTrackIndex = 0;

        public CDRipperForm()
        {
            // InitializeComponent must come first, because OnLanguageChanged writes to the columns
            // and buttons it creates.
            InitializeComponent();
            OnLanguageChanged();
            txtOutputDir.Text = AppConfig.ConvertOutputDir;
        }

        protected override void OnLoad(EventArgs e)
        {
            base.OnLoad(e);

            // These are events on the CDRipper class itself, not on an instance. Each subscription
            // here is paired with the removal in OnFormClosed.
            Ripper.onCDPlayerStatusChanged += CDRipper_onCDPlayerStatusChanged;
            Ripper.onCddbServersAvailable += CDRipper_onCddbServersAvailable;
            Ripper.onCddbInfoAvailable += CDRipper_onCddbInfoAvailable;
            Ripper.onRipping += CDRipper_onRipping;

            // Formats are loaded before drives. Selecting a drive runs ShowDevice and then
            // UpdateButtons, which reads cboFormat.SelectedItem to decide whether the quality box
            // is enabled.
            LoadFormats();
            LoadDevices();
        }

        protected override void OnFormClosing(FormClosingEventArgs e)
        {
            // Closing is not blocked by a rip; the ripper is only asked to stop.
            if (ripping)
            {
                cancelled = true;
                Ripper.StopRip();
            }
            base.OnFormClosing(e);
        }

        protected override void OnFormClosed(FormClosedEventArgs e)
        {
            Ripper.onCDPlayerStatusChanged -= CDRipper_onCDPlayerStatusChanged;
            Ripper.onCddbServersAvailable -= CDRipper_onCddbServersAvailable;
            Ripper.onCddbInfoAvailable -= CDRipper_onCddbInfoAvailable;
            Ripper.onRipping -= CDRipper_onRipping;
            base.OnFormClosed(e);
        }

        private void LoadFormats()
        {
            OptionsForm.LoadItemsWithFix<string>(ref cboFormat, Ripper.OutputFormats, "MP3", "MP3", null, true);
            // The captions line up index for index with CDRipper.AudioQualitys.
            string[] langs = new string[] { Lang.Get("AudioQualityHigh", false), Lang.Get("AudioQualityStandard", false), Lang.Get("AudioQualityLow", false) };
            OptionsForm.LoadItemsWithFix<string>(ref cboQuality, Ripper.AudioQualitys, "Standard", "Standard", langs, true);
        }

        private void LoadDevices()
        {
            // Items.Clear leaves no selection, so setting SelectedIndex to 0 below raises
            // SelectedIndexChanged, which runs ShowDevice.
            cboDrives.Items.Clear();
            DeviceInfo[] devices = Ripper.GetDevices();
            if (devices != null)
            {
                cboDrives.Items.AddRange(devices);
            }

            if (cboDrives.Items.Count > 0)
            {
                cboDrives.SelectedIndex = 0;
            }
            else
            {
                // With no drive nothing raises SelectedIndexChanged, so ShowDevice is called
                // directly. It shows the not-ready state and leaves Rip disabled.
                ShowDevice();
            }
        }

        /// <summary>
        /// Shows the selected drive's state and, when it is ready, its tracks, and asks CDDB for the
        /// album (nothing happens until the server list has arrived).
        /// </summary>
        private void ShowDevice()
        {
            // The as cast gives null when nothing is selected.
            device = cboDrives.SelectedItem as DeviceInfo;
            lvTracks.Items.Clear();
            lblAlbum.Text = "";
            // The && skips DetectDeviceState when there is no drive.
            bool ready = device != null && Ripper.DetectDeviceState(device) == enumCdStatus.Ready;
            lblState.Text = Lang.Get(ready ? "CDRipperReady" : "CDRipperNotReady");
            if (ready)
            {
                ShowTracks();
                // The answer comes later through onCddbInfoAvailable. If the servers are not known
                // yet, CDRipper_onCddbServersAvailable asks again.
                Ripper.FetchCDDBInfo(device);
            }
            UpdateButtons();
        }

        /// <summary>
        /// Reads the tracks again (with their CDDB titles when known), keeping which ones are checked.
        /// </summary>
        private void ShowTracks()
        {
            // Checked states are kept by track Index, not by row position. ShowDevice clears the
            // list before calling this, so a newly shown drive starts with every track checked.
            Dictionary<int, bool> checkedTracks = new Dictionary<int, bool>();
            foreach (ListViewItem item in lvTracks.Items)
            {
                checkedTracks[((TrackInfo)item.Tag).Index] = item.Checked;
            }

            lvTracks.Items.Clear();
            TrackInfo[] tracks = device != null ? Ripper.GetTracks(device) : null;
            if (tracks != null)
            {
                foreach (TrackInfo track in tracks)
                {
                    ListViewItem item = new ListViewItem(new string[] { track.Index.ToString("00"), track.Title, track.DurationString, "" });
                    item.Tag = track;
                    // A track not seen before is checked. A known track keeps its state, so track
                    // 3 left unchecked stays unchecked when the CDDB titles replace its name.
                    item.Checked = !checkedTracks.ContainsKey(track.Index) || checkedTracks[track.Index];
                    lvTracks.Items.Add(item);
                }
            }
            UpdateButtons();
        }

        #region control events
        private void cboDrives_SelectedIndexChanged(object sender, EventArgs e)
        {
            ShowDevice();
        }

        private void cboFormat_SelectedIndexChanged(object sender, EventArgs e)
        {
            // This uses the same rule as UpdateButtons: quality is offered only when not ripping
            // and when the ripper says the format has a quality choice.
            cboQuality.Enabled = !ripping && cboFormat.SelectedItem != null && Ripper.HasQualityChoose(cboFormat.SelectedItem.ToString());
        }

        private void btnBrowse_Click(object sender, EventArgs e)
        {
            using (FolderBrowserDialog dialog = new FolderBrowserDialog())
            {
                dialog.Description = Lang.Get("SelectFolder");
                dialog.ShowNewFolderButton = true;
                // The browser starts in the current folder only if that folder exists. The folder
                // chosen here is not written back to AppConfig.ConvertOutputDir, which this dialog
                // only reads in its constructor.
                if (Directory.Exists(txtOutputDir.Text))
                {
                    dialog.SelectedPath = txtOutputDir.Text;
                }
                if (dialog.ShowDialog(this) == DialogResult.OK && !string.IsNullOrEmpty(dialog.SelectedPath))
                {
                    txtOutputDir.Text = dialog.SelectedPath;
                }
            }
        }

        private void btnOpenFolder_Click(object sender, EventArgs e)
        {
            FileDirectoryProcessor.OpenDirectory(txtOutputDir.Text, "");
        }

        /// <summary>
        /// Rips the checked tracks, one file each; the progress comes through onRipping.
        /// </summary>
        private void btnRip_Click(object sender, EventArgs e)
        {
            List<TrackInfo> tracks = new List<TrackInfo>();
            foreach (ListViewItem item in lvTracks.Items)
            {
                // Every row's Process cell is cleared before the guard, so the last rip's results
                // disappear even when this click then does nothing.
                item.SubItems[COL_PROCESS].Text = "";
                if (item.Checked)
                {
                    tracks.Add((TrackInfo)item.Tag);
                }
            }
            // Nothing happens when there is no drive, no checked track, or a rip is already
            // running.
            if (device == null || tracks.Count == 0 || ripping)
            {
                return;
            }

            ripping = true;
            cancelled = false;
            lastTrackIndex = 0;
            pgbTotal.Value = 0;
            lblStatus.Text = Lang.Get("Preparing");
            UpdateButtons();
            try
            {
                // A quality index of -1 (no selection) becomes 0. enumRipType.SeparateFile gives
                // one file per track. Any exception thrown on this line is reported below as a
                // failed rip.
                Ripper.StartRip(device, tracks.ToArray(), cboFormat.SelectedItem.ToString(), Ripper.AudioQualitys[Math.Max(0, cboQuality.SelectedIndex)],
                    txtOutputDir.Text, enumRipType.SeparateFile, 0);
            }
            catch (Exception ex)
            {
                log.ErrorFormat("Failed to start ripping, {0}, {1}.", txtOutputDir.Text, ex.Message);
                // ripping is reset so UpdateButtons unlocks the controls; no rip event will follow
                // to do it.
                ripping = false;
                lblStatus.Text = string.Format("{0}\n{1}", Lang.Get("RipFailed"), ex.Message);
                UpdateButtons();
            }
        }

        private void btnCancel_Click(object sender, EventArgs e)
        {
            if (ripping)
            {
                cancelled = true;
                // This only requests the stop. The Completed event that follows uses cancelled to
                // show the rip as stopped.
                Ripper.StopRip();
            }
        }

        private void btnClose_Click(object sender, EventArgs e)
        {
            Close();
        }
        #endregion

        #region CDRipper events
        private void CDRipper_onCDPlayerStatusChanged(DeviceInfo dev, bool isReady)
        {
            SafeBeginInvokeCallback(() =>
            {
                // Changes on other drives are ignored. So are changes during a rip, because
                // ShowDevice would rebuild the list and erase the progress cells.
                if (!ripping && dev != null && device != null && dev.Index == device.Index)
                {
                    ShowDevice();
                }
            });
        }

        private void CDRipper_onCddbServersAvailable(bool available)
        {
            SafeBeginInvokeCallback(() =>
            {
                // This is the second request for the album; ShowDevice's request does nothing
                // until the servers are available. It runs only when a ready drive's tracks are
                // shown.
                if (available && device != null && lvTracks.Items.Count > 0)
                {
                    Ripper.FetchCDDBInfo(device);
                }
            });
        }

        private void CDRipper_onCddbInfoAvailable(CDRipperCddbInfo info, DeviceInfo dev)
        {
            SafeBeginInvokeCallback(() =>
            {
                // A failed lookup leaves the album label unchanged. So does a late answer for a
                // drive that is no longer selected.
                if (info == null || info.State != enumCDDBInfoState.Success || dev == null || device == null || dev.Index != device.Index)
                {
                    return;
                }

                lblAlbum.Text = string.Format("{0}: {1}    {2}: {3}    {4}: {5}    {6}: {7}", Lang.Get("CDRipperAlbum"), info.AlbumTitle,
                    Lang.Get("CDRipperAuthor"), info.AlbumArtist, Lang.Get("CDRipperGenre"), info.AlbumGenre, Lang.Get("CDRipperYear"), info.AlbumYear);
                if (!ripping)
                {
                    // The tracks are read again to pick up the CDDB titles, but not during a rip,
                    // since the rebuild would lose the Process column.
                    ShowTracks();
                }
            });
        }

        private void CDRipper_onRipping(CDRipperEventArgs e)
        {
            enumRipState state = e.State;
            int trackIndex = e.TrackIndex;
            int trackPercent = e.TrackPercent;
            // The percentage is clamped to 0..100 because ProgressBar.Value throws outside
            // Minimum..Maximum, which by default is 0..100.
            int totalPercent = Math.Max(0, Math.Min(100, e.TotalPercent));
            string error = e.ErrorMessage;
            SafeBeginInvokeCallback(() =>
            {
                // Events that arrive after Completed or Failed has ended the rip, or when this
                // dialog started no rip, are dropped.
                if (!ripping)
                {
                    return;
                }

                switch (state)
                {
                    case enumRipState.Ripping:
                        // When a new track starts, the previous one is marked 100%. For example,
                        // track 1 at 40% followed by track 2 at 5% sets track 1 to 100% and track
                        // 2 to 5%.
                        if (trackIndex != lastTrackIndex)
                        {
                            SetTrackProcess(lastTrackIndex, "100%");
                            lastTrackIndex = trackIndex;
                        }
                        SetTrackProcess(trackIndex, trackPercent + "%");
                        pgbTotal.Value = totalPercent;
                        lblStatus.Text = "";
                        break;

                    case enumRipState.Completed:
                        ripping = false;
                        // Completed ends both a finished rip and a stopped one; cancelled tells
                        // the two apart. On a stop the total bar stays where it was.
                        if (cancelled)
                        {
                            SetTrackProcess(lastTrackIndex, Lang.Get("Stopped"));
                            lblStatus.Text = Lang.Get("RipStopped");
                        }
                        else
                        {
                            SetTrackProcess(lastTrackIndex, "100%");
                            pgbTotal.Value = 100;
                            lblStatus.Text = Lang.Get("RipCompleted");
                        }
                        break;

                    case enumRipState.Failed:
                        // On failure each track cell keeps the last value shown, and the ripper's
                        // message goes under the RipFailed text.
                        ripping = false;
                        log.ErrorFormat("Ripping failed, {0}.", error);
                        lblStatus.Text = string.Format("{0}\n{1}", Lang.Get("RipFailed"), error);
                        break;
                }
                // UpdateButtons runs after every event, so the controls unlock as soon as ripping
                // becomes false.
                UpdateButtons();
            });
        }
        #endregion

        private void SetTrackProcess(int trackIndex, string text)
        {
            foreach (ListViewItem item in lvTracks.Items)
            {
                // Every row with that Index is set; an unknown index matches no row.
                if (((TrackInfo)item.Tag).Index == trackIndex)
                {
                    item.SubItems[COL_PROCESS].Text = text;
                }
            }
        }

        private void UpdateButtons()
        {
            // Rip needs at least one row, not a checked one; btnRip_Click checks for checked
            // tracks.
            btnRip.Enabled = !ripping && lvTracks.Items.Count > 0;
            btnCancel.Enabled = ripping;
            // The drive, format, folder and track list are locked during a rip, so the tracks and
            // settings passed to StartRip cannot change under it.
            cboDrives.Enabled = cboFormat.Enabled = btnBrowse.Enabled = lvTracks.Enabled = !ripping;
            cboQuality.Enabled = !ripping && cboFormat.SelectedItem != null && Ripper.HasQualityChoose(cboFormat.SelectedItem.ToString());
        }

        private void OnLanguageChanged()
        {
            Text = Lang.Get("CDRipper");
            // The number column has the same caption in every language.
            lvTracks.Columns[0].Text = "#";
            lvTracks.Columns[1].Text = Lang.Get("Title");
            lvTracks.Columns[2].Text = Lang.Get("Duration");
            lvTracks.Columns[3].Text = Lang.Get("Process");
            btnRip.CustomText = Lang.Get("CDRipperRip");
            btnCancel.CustomText = Lang.Get("Cancel");
            btnClose.CustomText = Lang.Get("Close");
            btnBrowse.Text = Lang.Get("ChooseFolder");
            btnOpenFolder.Text = Lang.Get("OpenFolder");
        }

        #region Designer controls
        /// <summary>
        /// Drive and its state, album info, the track list; format, quality, output folder, progress
        /// and status below it, then Rip, Cancel and Close.
        /// </summary>
        private void InitializeComponent()
        {
            this.SuspendLayout();
            this.cboDrives = new ComboBox() { Name = "cboDrives", DropDownStyle = ComboBoxStyle.DropDownList, Width = DpiProcessor.GetScaledValue(300, ScaleXY.X) };
            this.cboDrives.SelectedIndexChanged += new EventHandler(this.cboDrives_SelectedIndexChanged);
            this.lblState = new Label() { Name = "lblState", AutoSize = true };
            this.lblAlbum = new Label() { Name = "lblAlbum", AutoSize = true };
            this.lvTracks = new ListView() { Name = "lvTracks", Dock = DockStyle.Fill, View = View.Details, CheckBoxes = true, FullRowSelect = true, HideSelection = false };
            this.lvTracks.Columns.Add("#", DpiProcessor.GetScaledValue(50, ScaleXY.X));
            this.lvTracks.Columns.Add("Title", DpiProcessor.GetScaledValue(340, ScaleXY.X));
            this.lvTracks.Columns.Add("Duration", DpiProcessor.GetScaledValue(90, ScaleXY.X));
            this.lvTracks.Columns.Add("Process", DpiProcessor.GetScaledValue(110, ScaleXY.X));
            this.cboFormat = new ComboBox() { Name = "cboFormat", DropDownStyle = ComboBoxStyle.DropDownList };
            this.cboFormat.SelectedIndexChanged += new EventHandler(this.cboFormat_SelectedIndexChanged);
            this.cboQuality = new ComboBox() { Name = "cboQuality", DropDownStyle = ComboBoxStyle.DropDownList };
            this.txtOutputDir = new TextBox() { Name = "txtOutputDir", ReadOnly = true, Width = DpiProcessor.GetScaledValue(300, ScaleXY.X) };
            this.btnBrowse = new Button() { Name = "btnBrowse", AutoSize = true };
            this.btnBrowse.Click += new EventHandler(this.btnBrowse_Click);
            this.btnOpenFolder = new Button() { Name = "btnOpenFolder", AutoSize = true };
            this.btnOpenFolder.Click += new EventHandler(this.btnOpenFolder_Click);
            this.pgbTotal = new ProgressBar() { Name = "pgbTotal", Width = DpiProcessor.GetScaledValue(600, ScaleXY.X) };
            this.lblStatus = new Label() { Name = "lblStatus", AutoSize = true, MaximumSize = new Size(DpiProcessor.GetScaledValue(600, ScaleXY.X), 0) };
            this.btnRip = DialogLayout.NewButton("btnRip", this.btnRip_Click);
            this.btnRip.ColorStyle = RoundButton2.ColorStyles.Blue;
            this.btnCancel = DialogLayout.NewButton("btnCancel", this.btnCancel_Click);
            this.btnClose = DialogLayout.NewButton("btnClose", this.btnClose_Click);

            var top = new FlowLayoutPanel()
            {
                Dock = DockStyle.Top,
                FlowDirection = FlowDirection.TopDown,
                WrapContents = false,
                AutoSize = true,
                Padding = DpiProcessor.GetScaledPadding(8, 4, 8, 4),
            };
            top.Controls.Add(DialogLayout.NewRow(new Label() { AutoSize = true, Text = Lang.Get("CDRipperDrive") }, this.cboDrives, this.lblState));
            top.Controls.Add(this.lblAlbum);
            var options = DialogLayout.NewOutputPanel(this.cboFormat, this.cboQuality, this.txtOutputDir, this.btnBrowse, this.btnOpenFolder, this.pgbTotal, this.lblStatus);
            var buttons = DialogLayout.NewButtonRow(this.btnClose, this.btnCancel, this.btnRip);

            this.Controls.Add(this.lvTracks);
            this.Controls.Add(top);
            this.Controls.Add(options);
            this.Controls.Add(buttons);
            this.ClientSize = DpiProcessor.GetScaledSize(640, 520);
            this.StartPosition = FormStartPosition.CenterParent;
            this.Name = "CDRipperForm";
            this.ResumeLayout(false);
        }
        #endregion
    }
}
