/*
 * The download page. Child tab 0 lists the downloads of DownloadProcessor with their state and
 * progress, which follow each DownTrack's events; the user pauses, resumes or removes them and
 * reads their logs. Child tab 1 lists the finished files (DownloadIO keeps them across sessions);
 * the user plays them (PlayerProcessor), opens their folder or takes them off the list. A download
 * that finishes leaves the first list for the second.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using log4net;
using Zenvitor.AudioRecorder.Data;
using Zenvitor.AudioRecorder.Forms;
using Zenvitor.AudioRecorder.IO;
using Zenvitor.AudioRecorder.Processors;
using Zenvitor.AudioRecorder.Resource;
using Zenvitor.CommUtilities;
using Zenvitor.MusicDownloader;

namespace Zenvitor.AudioRecorder.Controls
{
    public class DownloadContent : BaseContent
    {
        static ILog log = LogManager.GetLogger(typeof(DownloadContent));

        private Label lblTitle;
        private TabControl tabLists;
        private TabPage tabDownloading;
        private TabPage tabDownloaded;
        private DataGridView gridDownloading;
        private DataGridView gridDownloaded;
        private RoundButton2 btnPause;
        private RoundButton2 btnResume;
        private RoundButton2 btnRemove;
        private RoundButton2 btnLogs;
        private RoundButton2 btnPlay;
        private RoundButton2 btnOpenFolder;
        private RoundButton2 btnRemoveDownloaded;

        /// <summary>
        /// The finished files, saved by DownloadIO on every change.
        /// </summary>
        private TrackList completedList = new TrackList();

        public DownloadContent()
        {
            this.lblTitle = new Label();
            this.lblTitle.AutoSize = true;
            this.lblTitle.Name = "lblTitle";
            this.lblTitle.Font = Fonts.Font14Bold;
            this.lblTitle.ForeColor = ResMgr.Table.ContentForeColor;
            this.lblTitle.Location = new Point(DpiProcessor.GetScaledValue(24, ScaleXY.X), DpiProcessor.GetScaledValue(16, ScaleXY.Y));

            this.gridDownloading = CreateGrid("gridDownloading", "Title", "Size", "Process", "Status", "Speed");
            this.gridDownloaded = CreateGrid("gridDownloaded", "Title", "Duration", "Size", "DateAdded");
            this.gridDownloaded.CellDoubleClick += (s, e) => btnPlay_Click(s, e);

            this.btnPause = CreateButton("btnPause", btnPause_Click);
            this.btnResume = CreateButton("btnResume", btnResume_Click);
            this.btnRemove = CreateButton("btnRemove", btnRemove_Click);
            this.btnLogs = CreateButton("btnLogs", btnLogs_Click);
            this.btnPlay = CreateButton("btnPlay", btnPlay_Click);
            this.btnOpenFolder = CreateButton("btnOpenFolder", btnOpenFolder_Click);
            this.btnRemoveDownloaded = CreateButton("btnRemoveDownloaded", btnRemoveDownloaded_Click);

            this.tabDownloading = CreateTab("tabDownloading", gridDownloading, btnPause, btnResume, btnRemove, btnLogs);
            this.tabDownloaded = CreateTab("tabDownloaded", gridDownloaded, btnPlay, btnOpenFolder, btnRemoveDownloaded);
            this.tabLists = new TabControl();
            this.tabLists.Name = "tabLists";
            this.tabLists.Dock = DockStyle.Fill;
            this.tabLists.TabPages.Add(tabDownloading);
            this.tabLists.TabPages.Add(tabDownloaded);

            this.Controls.Add(this.tabLists);
            this.Controls.Add(this.lblTitle);
            // The title sits in the top padding, the lists fill the rest.
            this.Padding = new Padding(DpiProcessor.GetScaledValue(24, ScaleXY.X), DpiProcessor.GetScaledValue(56, ScaleXY.Y),
                DpiProcessor.GetScaledValue(24, ScaleXY.X), DpiProcessor.GetScaledValue(16, ScaleXY.Y));
            this.Name = "DownloadContent";
        }

        public override void OnInitialize()
        {
            base.OnInitialize();
            OnLanguageChanged();
            LanguageProcessor.LanguageChanged += OnLanguageChanged;

            foreach (Track track in DownloadIO.LoadCompletedItems())
            {
                AddCompleted(track);
            }

            DownloadProcessor.OnAddingToDownload += OnAddingToDownload;
            DownloadProcessor.OnRemovingFromDownload += OnRemovingFromDownload;
            // Tracks queued before the page existed (the queue restored at start).
            TrackList queue = DownloadProcessor.DownloadingList;
            for (int i = 0; queue != null && i < queue.Count; i++)
            {
                OnAddingToDownload(queue.GetTrack(i), EventArgs.Empty);
            }
        }

        public override void OnFormClosing()
        {
            base.OnFormClosing();
            LanguageProcessor.LanguageChanged -= OnLanguageChanged;
            DownloadProcessor.OnAddingToDownload -= OnAddingToDownload;
            DownloadProcessor.OnRemovingFromDownload -= OnRemovingFromDownload;
        }

        /// <summary>
        /// 0 shows the downloads, 1 the finished files.
        /// </summary>
        public override void OnShow(int childTabIndex)
        {
            base.OnShow(childTabIndex);
            if (childTabIndex >= 0 && childTabIndex < tabLists.TabCount)
            {
                tabLists.SelectedIndex = childTabIndex;
            }
        }

        #region Download events

        private void OnAddingToDownload(object sender, EventArgs e)
        {
            DownTrack dtrack = sender as DownTrack;
            if (dtrack == null)
            {
                return;
            }
            SafeInvokeCallback(() =>
            {
                if (FindRow(gridDownloading, dtrack) != null)
                {
                    return;
                }
                dtrack.DownloadStateChanged += OnTrackChanged;
                dtrack.DownloadProgressChanged += OnTrackChanged;
                dtrack.DownloadFileInfoChanged += OnTrackChanged;
                int i = gridDownloading.Rows.Add();
                gridDownloading.Rows[i].Tag = dtrack;
                UpdateRow(gridDownloading.Rows[i]);
            }, false);
        }

        /// <summary>
        /// Raised on the manager thread before the track leaves the queue: a finished one goes to
        /// the list of finished files.
        /// </summary>
        private void OnRemovingFromDownload(object sender, EventArgs e)
        {
            DownTrack dtrack = sender as DownTrack;
            if (dtrack == null)
            {
                return;
            }
            dtrack.DownloadStateChanged -= OnTrackChanged;
            dtrack.DownloadProgressChanged -= OnTrackChanged;
            dtrack.DownloadFileInfoChanged -= OnTrackChanged;
            bool completed = dtrack.DownloadState == enumDownloadState.STATE_COMPLETED;
            SafeInvokeCallback(() =>
            {
                DataGridViewRow row = FindRow(gridDownloading, dtrack);
                if (row != null)
                {
                    gridDownloading.Rows.Remove(row);
                }
                if (completed)
                {
                    AddCompleted(new Track(dtrack));
                    DownloadIO.SaveCompletedItems(completedList);
                }
            }, false);
        }

        private void OnTrackChanged(object sender, EventArgs e)
        {
            SafeInvokeCallback(() =>
            {
                DataGridViewRow row = FindRow(gridDownloading, sender);
                if (row != null)
                {
                    UpdateRow(row);
                }
            }, false);
        }

        private void UpdateRow(DataGridViewRow row)
        {
            DownTrack dtrack = (DownTrack)row.Tag;
            row.Cells[0].Value = string.IsNullOrEmpty(dtrack.FileName) ? dtrack.Url : dtrack.FileName;
            row.Cells[1].Value = dtrack.DownloadedSizeStr ?? dtrack.SizeStr;
            row.Cells[3].Value = GetStateText(dtrack);
            row.Cells[4].Value = dtrack.DownloadState == enumDownloadState.STATE_DOWNLOADING && dtrack.Speed > 0
                && !double.IsInfinity(dtrack.Speed) ? SizeProcessor.SizeToFormatted((long)dtrack.Speed) + "/s" : "";
            DataGridViewProcessCell cell = (DataGridViewProcessCell)row.Cells[2];
            switch (dtrack.DownloadState)
            {
                case enumDownloadState.STATE_ERROR:
                    cell.Status = DataGridViewProcessCell.CellStatus.Failed;
                    break;
                case enumDownloadState.STATE_COMPLETED:
                    cell.Status = DataGridViewProcessCell.CellStatus.Finished;
                    break;
                default:
                    cell.Status = dtrack.DownloadProcess > 0 ? DataGridViewProcessCell.CellStatus.Processing : DataGridViewProcessCell.CellStatus.None;
                    cell.Percent = (int)(dtrack.DownloadProcess * 100);
                    break;
            }
        }

        private static string GetStateText(DownTrack dtrack)
        {
            switch (dtrack.DownloadState)
            {
                case enumDownloadState.STATE_ERROR: return Lang.Get("Failed");
                case enumDownloadState.STATE_CONNECTION: return Lang.Get("DownStateConnecting");
                case enumDownloadState.STATE_DOWNLOADING: return Lang.Get("DownStateDownloading");
                case enumDownloadState.STATE_PROCESSING: return Lang.Get("Converting");
                case enumDownloadState.STATE_COMPLETED: return Lang.Get("DownStateCompleted");
                default: return Lang.Get(dtrack.WaittingStart ? "DownStateWaiting" : "DownStatePaused");
            }
        }

        private void AddCompleted(Track track)
        {
            completedList.AddTrack(track);
            int i = gridDownloaded.Rows.Add(track.FileName, track.DurationStr, track.SizeStr, track.DateAdded);
            gridDownloaded.Rows[i].Tag = track;
        }

        #endregion

        #region UI event handling

        private void btnPause_Click(object sender, EventArgs e)
        {
            foreach (DownTrack dtrack in SelectedTags<DownTrack>(gridDownloading))
            {
                dtrack.StopDownload();
                OnTrackChanged(dtrack, EventArgs.Empty);
            }
        }

        /// <summary>
        /// The manager starts a resumed track when a slot is free; it goes on from its temp file.
        /// </summary>
        private void btnResume_Click(object sender, EventArgs e)
        {
            foreach (DownTrack dtrack in SelectedTags<DownTrack>(gridDownloading))
            {
                if (dtrack.DownloadState == enumDownloadState.STATE_PAUSED)
                {
                    dtrack.WaittingStart = true;
                    OnTrackChanged(dtrack, EventArgs.Empty);
                }
            }
        }

        private void btnRemove_Click(object sender, EventArgs e)
        {
            foreach (DownTrack dtrack in SelectedTags<DownTrack>(gridDownloading))
            {
                DownloadProcessor.RemoveFromDownload(dtrack, DownTrack.RemovingTpye.Manual);
            }
        }

        private void btnLogs_Click(object sender, EventArgs e)
        {
            foreach (DownTrack dtrack in SelectedTags<DownTrack>(gridDownloading))
            {
                DownloadLogsForm.Show(FindForm(), dtrack.LogText);
                break;
            }
        }

        private void btnPlay_Click(object sender, EventArgs e)
        {
            foreach (Track track in SelectedTags<Track>(gridDownloaded))
            {
                PlayerProcessor.Play(track);
                break;
            }
        }

        private void btnOpenFolder_Click(object sender, EventArgs e)
        {
            foreach (Track track in SelectedTags<Track>(gridDownloaded))
            {
                FileDirectoryProcessor.OpenDirectoryForFile(track.FullPath);
                return;
            }
            FileDirectoryProcessor.OpenDirectory(AppConfig.DownOutputDir);
        }

        /// <summary>
        /// Takes the files off the list; the files stay on disk.
        /// </summary>
        private void btnRemoveDownloaded_Click(object sender, EventArgs e)
        {
            foreach (DataGridViewRow row in gridDownloaded.SelectedRows)
            {
                completedList.Remove((Track)row.Tag);
                gridDownloaded.Rows.Remove(row);
            }
            DownloadIO.SaveCompletedItems(completedList);
        }

        #endregion

        #region Helpers

        private static DataGridViewRow FindRow(DataGridView grid, object tag)
        {
            foreach (DataGridViewRow row in grid.Rows)
            {
                if (row.Tag == tag)
                {
                    return row;
                }
            }
            return null;
        }

        private static List<T> SelectedTags<T>(DataGridView grid) where T : class
        {
            List<T> tags = new List<T>();
            foreach (DataGridViewRow row in grid.SelectedRows)
            {
                tags.Add(row.Tag as T);
            }
            return tags;
        }

        private static DataGridView CreateGrid(string name, params string[] columns)
        {
            DataGridView grid = new DataGridView();
            grid.Name = name;
            grid.Dock = DockStyle.Fill;
            SetUpList(grid);
            grid.BackgroundColor = Color.White;
            grid.BorderStyle = BorderStyle.None;
            grid.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill;
            foreach (string column in columns)
            {
                if (column == "Process")
                {
                    grid.Columns.Add(new DataGridViewProcessColumn { Name = column });
                }
                else
                {
                    grid.Columns.Add(column, column);
                }
            }
            grid.Columns[0].FillWeight = 300;
            return grid;
        }

        private static RoundButton2 CreateButton(string name, EventHandler click)
        {
            RoundButton2 button = new RoundButton2();
            button.Name = name;
            button.AutoWidth = true;
            button.Size = DpiProcessor.GetScaledSize(100, 24);
            button.Margin = new Padding(0, 6, DpiProcessor.GetScaledValue(8, ScaleXY.X), 6);
            button.Click += click;
            return button;
        }

        private static TabPage CreateTab(string name, DataGridView grid, params RoundButton2[] buttons)
        {
            FlowLayoutPanel bar = new FlowLayoutPanel();
            bar.Dock = DockStyle.Top;
            bar.Height = DpiProcessor.GetScaledValue(36, ScaleXY.Y);
            bar.Controls.AddRange(buttons);
            TabPage tab = new TabPage();
            tab.Name = name;
            tab.BackColor = Color.White;
            tab.Controls.Add(grid);
            tab.Controls.Add(bar);
            return tab;
        }

        #endregion

        private void OnLanguageChanged()
        {
            this.lblTitle.Text = Lang.Get("Download");
            this.tabDownloading.Text = Lang.Get("DownloadingTab");
            this.tabDownloaded.Text = Lang.Get("DownloadedTab");
            foreach (DataGridView grid in new DataGridView[] { gridDownloading, gridDownloaded })
            {
                foreach (DataGridViewColumn column in grid.Columns)
                {
                    column.HeaderText = Lang.Get(column.Name);
                }
            }
            btnPause.CustomText = Lang.Get("Pause");
            btnResume.CustomText = Lang.Get("Resume");
            btnRemove.CustomText = btnRemoveDownloaded.CustomText = Lang.Get("Remove");
            btnLogs.CustomText = Lang.Get("ViewLogs");
            btnPlay.CustomText = Lang.Get("Play");
            btnOpenFolder.CustomText = Lang.Get("OpenFolder");
            foreach (RoundButton2 button in new RoundButton2[] { btnPause, btnResume, btnRemove, btnLogs, btnPlay, btnOpenFolder, btnRemoveDownloaded })
            {
                button.UpdateWidth();
            }
        }
    }
}
