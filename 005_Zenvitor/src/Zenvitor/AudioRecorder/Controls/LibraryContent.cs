/*
 * The library page. On the left the playlists of the audio library (part 002), the recorded
 * playlist first, each with its count; on the right the tracks of the selected one
 * (Track.LoadFromLibPlaylist: name, duration, size, date). Playlists are created, renamed and
 * deleted through PlaylistNamingForm; files are added (the library's formats), removed from the
 * list or sent to the recycle bin, renamed on disk (Track.RenameTrack, then the playlist entry),
 * shown in their folder, played (PlayerProcessor, with this page as the list the player bar walks)
 * and their tags edited (ID3EditForm). The track grid is RecordProcessor's RecordingPlaylist, so new
 * recordings go to the recorded playlist; the page reloads whenever it is shown.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using log4net;
using Zenvitor.AudioLibrary;
using Zenvitor.AudioRecorder.Data;
using Zenvitor.AudioRecorder.Forms;
using Zenvitor.AudioRecorder.Processors;
using Zenvitor.AudioRecorder.Resource;
using Zenvitor.CommUtilities;
using LibraryConfig = Zenvitor.AudioLibrary.Config;

namespace Zenvitor.AudioRecorder.Controls
{
    /// <summary>
    /// As an IPlayItemHolder, the page answers the player's questions about the current, previous
    /// and next items from its own grid order.
    /// </summary>
    public class LibraryContent : BaseContent, IPlayItemHolder
    {
        private static ILog log = LogManager.GetLogger(typeof(LibraryContent));

        private Label lblTitle;
        private ListBox lstPlaylists;
        private RoundButton2 btnNewPlaylist;
        private RoundButton2 btnRenamePlaylist;
        private RoundButton2 btnDeletePlaylist;
        private FlowLayoutPanel pnlTrackButtons;
        private RoundButton2 btnAddFiles;
        private RoundButton2 btnRemove;
        private RoundButton2 btnRecycle;
        private RoundButton2 btnRenameTrack;
        private RoundButton2 btnOpenFolder;
        private RoundButton2 btnEditTags;
        private RoundButton2 btnPlay;
        private DataGridViewPlayList gridTracks;

        /// <summary>
        /// The playlists as the library lists them, in the order of the list box.
        /// </summary>
        private KeyValuePair<string, int>[] playlists = new KeyValuePair<string, int>[0];

        /// <summary>
        /// The tracks of the selected playlist, in the order of the grid's rows.
        /// </summary>
        private TrackList tracks = new TrackList();

        public LibraryContent()
        {
            InitializeComponent();
            LoadVisualStyles();
        }

        #region base content

        public override void OnInitialize()
        {
            base.OnInitialize();
            OnLanguageChanged();
            LanguageProcessor.LanguageChanged += OnLanguageChanged;
            PlayerProcessor.PlayingItemChanged += OnPlayingItemChanged;
            // The grid is handed to RecordProcessor each time the page initializes. New recordings
            // are then reported to this grid.
            RecordProcessor.RecordingPlaylist = this.gridTracks;
            // Null selects the first playlist, which is the recorded one when the library lists it
            // first.
            RefreshPlaylists(null);
        }

        public override void OnFormClosing()
        {
            base.OnFormClosing();
            LanguageProcessor.LanguageChanged -= OnLanguageChanged;
            PlayerProcessor.PlayingItemChanged -= OnPlayingItemChanged;
        }

        protected override void OnVisibleChanged(EventArgs e)
        {
            base.OnVisibleChanged(e);
            if (this.Visible)
            {
                // The page reloads each time it is shown, keeping the selection by name, so files
                // and counts changed while it was hidden appear.
                RefreshPlaylists(SelectedPlaylist);
            }
        }

        #endregion

        #region play item holder

        /// <summary>
        /// The row of the playing track when it is in the list, else the selected row; -1 for none.
        /// </summary>
        private int CurrentIndex
        {
            get
            {
                // The playing track wins over the grid selection, so next and previous follow
                // playback even after the user clicks a different row.
                Track playing = PlayerProcessor.PlayingTrack;
                if (playing != null && this.tracks.HasTrack(playing.ID))
                {
                    return this.tracks.GetTrackIndex(playing.ID);
                }
                return this.gridTracks.CurrentRow != null ? this.gridTracks.CurrentRow.Index : -1;
            }
        }

        public IPlayItem CurrentPlayItem
        {
            get { return this.tracks.GetTrack(CurrentIndex) as IPlayItem; }
        }

        public IPlayItem PreviousPlayItem
        {
            // This is null on the first row and when there is no current row.
            get { return CurrentIndex > 0 ? this.tracks.GetTrack(CurrentIndex - 1) as IPlayItem : null; }
        }

        public IPlayItem NextPlayItem
        {
            // This is null only when there is no current row. Otherwise it passes the following
            // index to the track list.
            get { return CurrentIndex >= 0 ? this.tracks.GetTrack(CurrentIndex + 1) as IPlayItem : null; }
        }

        public IPlayItem[] PlayItems
        {
            get { return Tracks.ToArray(); }
        }

        #endregion

        #region jobs

        /// <summary>
        /// The name of the selected playlist, the library's recorded-playlist name for the first.
        /// </summary>
        public string SelectedPlaylist
        {
            get
            {
                int i = this.lstPlaylists.SelectedIndex;
                // Null when nothing is selected, or when the index runs past the array while the
                // list is being refilled.
                return i >= 0 && i < this.playlists.Length ? this.playlists[i].Key : null;
            }
        }

        /// <summary>
        /// The tracks the grid shows, in its order.
        /// </summary>
        public List<Track> Tracks
        {
            get
            {
                List<Track> list = new List<Track>();
                for (int i = 0; i < this.tracks.Count; i++)
                {
                    list.Add(this.tracks.GetTrack(i) as Track);
                }
                return list;
            }
        }

        /// <summary>
        /// The tracks of the selected rows.
        /// </summary>
        public List<Track> SelectedTracks
        {
            get
            {
                // The grid's SelectedRows collection does not follow row order. Sorting by Index
                // makes FirstOrDefault the topmost selected row, and the Tag set in RefreshTracks
                // gives back the Track.
                return this.gridTracks.SelectedRows.Cast<DataGridViewRow>().OrderBy(r => r.Index).Select(r => r.Tag as Track).ToList();
            }
        }

        /// <summary>
        /// Reloads the playlists with their counts and selects the named one (the first when it is
        /// gone), which reloads its tracks.
        /// </summary>
        public void RefreshPlaylists(string select)
        {
            // When the library returns null, a single empty recorded playlist stands in, so the
            // list box always has at least one entry to select.
            this.playlists = Library.GetPlaylists() ?? new KeyValuePair<string, int>[] { new KeyValuePair<string, int>(LibraryConfig.RecordedPlaylistName, 0) };
            this.lstPlaylists.BeginUpdate();
            this.lstPlaylists.Items.Clear();
            foreach (var playlist in this.playlists)
            {
                // The recorded playlist shows a translated name, while playlists keeps the
                // library's key for selection and for library calls.
                string name = playlist.Key == LibraryConfig.RecordedPlaylistName ? Lang.Get("LibraryRecordedPlaylist") : playlist.Key;
                // Each entry shows its name and count, for example "Podcasts (12)".
                this.lstPlaylists.Items.Add(string.Format("{0} ({1})", name, playlist.Value));
            }
            this.lstPlaylists.EndUpdate();
            // FindIndex gives -1 for a null or vanished name, and Math.Max below turns that into
            // 0.
            int index = Array.FindIndex(this.playlists, p => p.Key == select);
            // Setting -1 first makes the next assignment a real change, so SelectedIndexChanged
            // fires and RefreshTracks reloads the grid even when the same index is chosen again.
            this.lstPlaylists.SelectedIndex = -1;
            this.lstPlaylists.SelectedIndex = Math.Max(0, index);
        }

        /// <summary>
        /// Fills the grid with the selected playlist's tracks.
        /// </summary>
        private void RefreshTracks()
        {
            // The track list and the grid rows are emptied together, so track index i and row i
            // always refer to the same track.
            this.tracks = new TrackList();
            this.gridTracks.Rows.Clear();
            if (SelectedPlaylist == null)
            {
                return;
            }
            foreach (Track track in Track.LoadFromLibPlaylist(SelectedPlaylist))
            {
                // Only tracks the list accepts get a row, which keeps rows and track indices
                // aligned.
                if (this.tracks.AddTrack(track))
                {
                    int row = this.gridTracks.Rows.Add(track.FileName, track.DurationStr, track.SizeStr, track.DateAdded);
                    // The Tag holds the Track, which is how SelectedTracks maps rows back to
                    // tracks.
                    this.gridTracks.Rows[row].Tag = track;
                }
            }
            // The recorded playlist cannot be renamed or deleted from here. The buttons are
            // re-enabled for any other playlist.
            this.btnRenamePlaylist.Enabled = this.btnDeletePlaylist.Enabled = SelectedPlaylist != LibraryConfig.RecordedPlaylistName;
        }

        public bool CreatePlaylist(string name)
        {
            // When the library refuses, the list is left as it was and false tells the caller to
            // report it.
            if (!Library.CreatePlaylist(name))
            {
                return false;
            }
            RefreshPlaylists(name);
            return true;
        }

        public bool RenamePlaylist(string newName, ref string errorMessage)
        {
            // The library fills errorMessage on failure; the click handler shows it.
            if (!Library.RenamePlaylist(SelectedPlaylist, newName, ref errorMessage))
            {
                return false;
            }
            RefreshPlaylists(newName);
            return true;
        }

        public bool DeletePlaylist(ref string errorMessage)
        {
            if (!Library.DeletePlaylist(SelectedPlaylist, ref errorMessage))
            {
                return false;
            }
            // The deleted playlist no longer exists, so the first one is selected.
            RefreshPlaylists(null);
            return true;
        }

        /// <summary>
        /// Adds the files of the library's formats that the list doesn't hold yet.
        /// </summary>
        public bool AddFiles(IEnumerable<string> files)
        {
            // Only supported files that the list does not yet hold are kept, with repeats in one
            // pick dropped. Picking a.mp3 twice plus b.txt leaves a.mp3 alone, if mp3 is a
            // supported format.
            string[] adding = files.Where(f => Library.IsSupportedFormat(f) && !this.tracks.HasTrack(f)).Distinct().ToArray();
            // With nothing left to add, the library is not called at all.
            if (adding.Length == 0 || !Library.AppendFiles(adding, SelectedPlaylist))
            {
                return false;
            }
            // Reloading updates the counts in the list box and shows the new rows.
            RefreshPlaylists(SelectedPlaylist);
            return true;
        }

        /// <summary>
        /// Takes the selected tracks off the list, and with toRecycleBin sends their files to the
        /// recycle bin; a playing one is stopped first.
        /// </summary>
        public bool RemoveSelectedTracks(bool toRecycleBin)
        {
            string[] files = SelectedTracks.Select(t => t.FullPath).ToArray();
            if (files.Length == 0)
            {
                return false;
            }
            // The playing track is stopped before its file is taken off the list or recycled.
            if (PlayerProcessor.PlayingTrack != null && files.Contains(PlayerProcessor.PlayingTrack.FullPath))
            {
                PlayerProcessor.Stop();
            }
            bool done = Library.RemoveFilesFromPlaylist(files, toRecycleBin, SelectedPlaylist);
            // The page reloads even when the library reports failure, so it shows whatever the
            // library now holds.
            RefreshPlaylists(SelectedPlaylist);
            return done;
        }

        /// <summary>
        /// Renames the selected track's file in its folder and its entry in the playlist;
        /// targetFileExist tells that a file of the new name is in the way.
        /// </summary>
        public bool RenameSelectedTrack(string newFileName, ref bool targetFileExist)
        {
            // Only the topmost selected track is renamed.
            Track track = SelectedTracks.FirstOrDefault();
            if (track == null)
            {
                return false;
            }
            // The old path is kept because RenameTrack changes the track's FullPath to the new
            // name, and the playlist entry is found by the old path.
            string oldPath = track.FullPath;
            if (!Track.RenameTrack(track, newFileName, ref targetFileExist))
            {
                return false;
            }
            Library.RenameFileName(oldPath, track.FullPath, SelectedPlaylist);
            RefreshPlaylists(SelectedPlaylist);
            return true;
        }

        /// <summary>
        /// Plays the selected track, with this page as the list the player bar walks.
        /// </summary>
        public void PlaySelectedTrack()
        {
            Track track = SelectedTracks.FirstOrDefault();
            if (track != null)
            {
                // The holder is set before Play, so the player bar's next and previous steps walk
                // this page's list.
                PlayerProcessor.PlayItemHolder = this;
                PlayerProcessor.Play(track);
            }
        }

        #endregion

        #region events

        private void lstPlaylists_SelectedIndexChanged(object sender, EventArgs e)
        {
            // Each selection change reloads the grid from the library.
            RefreshTracks();
        }

        private void btnNewPlaylist_Click(object sender, EventArgs e)
        {
            // A new playlist starts with an empty name; null means the dialog was cancelled.
            string name = AskName("", false);
            if (name != null && !CreatePlaylist(name))
            {
                // CreatePlaylist gives no message of its own, so a generic error is shown.
                ShowError(Lang.Get("Error"));
            }
        }

        private void btnRenamePlaylist_Click(object sender, EventArgs e)
        {
            string name = AskName(SelectedPlaylist, true);
            string error = "";
            if (name != null && !RenamePlaylist(name, ref error))
            {
                ShowError(error);
            }
        }

        private void btnDeletePlaylist_Click(object sender, EventArgs e)
        {
            string error = "";
            // Confirm runs first, and DeletePlaylist is called only when the user answers Yes.
            if (Confirm(Lang.Get("LibraryDeletePlaylistConfirm")) && !DeletePlaylist(ref error))
            {
                ShowError(error);
            }
        }

        private void btnAddFiles_Click(object sender, EventArgs e)
        {
            using (OpenFileDialog dlg = new OpenFileDialog())
            {
                dlg.Multiselect = true;
                // The filter pairs the translated label with one pattern per format. The formats
                // mp3 and wav give "*.mp3;*.wav".
                dlg.Filter = string.Format("{0}|{1}", Lang.Get("LibraryAudioFiles"), string.Join(";", Library.SupportFormats.Select(f => "*." + f)));
                if (dlg.ShowDialog(OwnerForm) == DialogResult.OK)
                {
                    AddFiles(dlg.FileNames);
                }
            }
        }

        private void btnRemove_Click(object sender, EventArgs e)
        {
            // Remove only takes entries off the list; the files stay on disk.
            RemoveSelectedTracks(false);
        }

        private void btnRecycle_Click(object sender, EventArgs e)
        {
            // Confirmation is asked only when something is selected.
            if (SelectedTracks.Count > 0 && Confirm(Lang.Get("LibraryRecycleConfirm")))
            {
                RemoveSelectedTracks(true);
            }
        }

        private void btnRenameTrack_Click(object sender, EventArgs e)
        {
            Track track = SelectedTracks.FirstOrDefault();
            // The dialog starts with the current file name; with no selected track no dialog
            // opens.
            string name = track != null ? AskName(track.FileName, true) : null;
            bool exists = false;
            if (name != null && !RenameSelectedTrack(name, ref exists))
            {
                // A name clash gets its own message; every other failure shows the generic error.
                ShowError(exists ? Lang.Get("LibraryFileExists") : Lang.Get("Error"));
            }
        }

        private void btnOpenFolder_Click(object sender, EventArgs e)
        {
            Track track = SelectedTracks.FirstOrDefault();
            if (track != null)
            {
                FileDirectoryProcessor.OpenDirectoryForFile(track.FullPath);
            }
        }

        private void btnEditTags_Click(object sender, EventArgs e)
        {
            Track track = SelectedTracks.FirstOrDefault();
            if (track == null)
            {
                return;
            }
            using (ID3EditForm dialog = new ID3EditForm())
            {
                dialog.TrackFile = track;
                // The tag editor is modal and owned by OwnerForm.
                dialog.ShowDialog(OwnerForm);
            }
        }

        private void btnPlay_Click(object sender, EventArgs e)
        {
            PlaySelectedTrack();
        }

        private void gridTracks_CellDoubleClick(object sender, DataGridViewCellEventArgs e)
        {
            // Double-clicking a column header gives row index -1, which is ignored.
            if (e.RowIndex >= 0)
            {
                PlaySelectedTrack();
            }
        }

        /// <summary>
        /// Marks the playing track's row; the player raises this on its own threads.
        /// </summary>
        private void OnPlayingItemChanged(object sender, EventArgs e)
        {
            SafeInvokeCallback(() =>
            {
                Track playing = PlayerProcessor.PlayingTrack;
                // This is -1 when nothing is playing or the playing track is not in this list.
                int i = playing != null ? this.tracks.GetTrackIndex(playing.ID) : -1;
                // The range check also covers a track index with no matching grid row.
                if (i >= 0 && i < this.gridTracks.Rows.Count)
                {
                    this.gridTracks.ClearSelection();
                    // Clearing the selection and moving the current cell marks the playing row.
                    // CurrentIndex uses that row as a fallback once nothing is playing.
                    this.gridTracks.CurrentCell = this.gridTracks.Rows[i].Cells[0];
                }
            }, false);
        }

        #endregion

        #region dialogs

        /// <summary>
        /// The name typed in PlaylistNamingForm, or null when cancelled.
        /// </summary>
        private string AskName(string name, bool renaming)
        {
            using (PlaylistNamingForm dialog = new PlaylistNamingForm())
            {
                dialog.NameText = name;
                dialog.Renaming = renaming;
                // Only OK returns the typed text; any other result counts as cancelled.
                return dialog.ShowDialog(OwnerForm) == DialogResult.OK ? dialog.NameText : null;
            }
        }

        private bool Confirm(string text)
        {
            // Only Yes counts as agreement; No or closing the box returns false.
            return MessageBoxForm.Show(OwnerForm, text, Lang.Get("Library"), MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.Yes;
        }

        private void ShowError(string text)
        {
            MessageBoxForm.Show(OwnerForm, text, Lang.Get("Error"), MessageBoxButtons.OK, MessageBoxIcon.Error);
        }

        #endregion

        #region display

        private void OnLanguageChanged()
        {
            this.lblTitle.Text = Lang.Get("Library");
            this.btnNewPlaylist.CustomText = Lang.Get("LibraryNewPlaylist");
            this.btnRenamePlaylist.CustomText = Lang.Get("Rename");
            this.btnDeletePlaylist.CustomText = Lang.Get("Delete");
            this.btnAddFiles.CustomText = Lang.Get("Add");
            this.btnRemove.CustomText = Lang.Get("Remove");
            this.btnRecycle.CustomText = Lang.Get("Delete");
            this.btnRenameTrack.CustomText = Lang.Get("Rename");
            this.btnOpenFolder.CustomText = Lang.Get("OpenFolder");
            this.btnEditTags.CustomText = Lang.Get("ID3");
            this.btnPlay.CustomText = Lang.Get("Play");
            this.gridTracks.Columns[0].HeaderText = Lang.Get("File");
            this.gridTracks.Columns[1].HeaderText = Lang.Get("Duration");
            this.gridTracks.Columns[2].HeaderText = Lang.Get("Size");
            this.gridTracks.Columns[3].HeaderText = Lang.Get("LibraryDateAdded");
            // Before the first load the list is empty and this is skipped. Afterwards the reload
            // translates the recorded playlist's name and keeps the selection.
            if (this.lstPlaylists.SelectedIndex >= 0)
            {
                RefreshPlaylists(SelectedPlaylist);
            }
            // The layout places buttons by their Right edges, so it is run again after the
            // captions change.
            PerformLayout();
        }

        private void LoadVisualStyles()
        {
            this.lblTitle.Font = Fonts.Font14Bold;
            this.lblTitle.ForeColor = this.lstPlaylists.ForeColor = this.gridTracks.DefaultCellStyle.ForeColor = ResMgr.Table.ContentForeColor;
            this.lstPlaylists.Font = this.gridTracks.Font = Fonts.Font11;
            foreach (RoundButton2 button in new RoundButton2[] { this.btnNewPlaylist, this.btnRenamePlaylist, this.btnDeletePlaylist,
                this.btnAddFiles, this.btnRemove, this.btnRecycle, this.btnRenameTrack, this.btnOpenFolder, this.btnEditTags, this.btnPlay })
            {
                // Heights and minimum widths are scaled through DpiProcessor; with AutoWidth each
                // button's width follows its caption, with the scaled 60 as its minimum.
                button.Height = DpiProcessor.GetScaledValue(28, ScaleXY.Y);
                button.MinWidth = DpiProcessor.GetScaledValue(60, ScaleXY.X);
                button.AutoWidth = true;
                button.Cursor = Cursors.Hand;
            }
            this.btnPlay.ColorStyle = RoundButton2.ColorStyles.Blue;
        }

        /// <summary>
        /// The title at the top; the playlists in a column on the left with their buttons above;
        /// the track buttons (wrapping) and the grid on the right.
        /// </summary>
        protected override void OnLayout(LayoutEventArgs e)
        {
            base.OnLayout(e);
            // Nothing is placed until InitializeComponent has created the grid.
            if (this.gridTracks == null)
            {
                return;
            }
            int margin = DpiProcessor.GetScaledValue(24, ScaleXY.X);
            int space = DpiProcessor.GetScaledValue(8, ScaleXY.X);
            this.lblTitle.Location = new Point(margin, DpiProcessor.GetScaledValue(16, ScaleXY.Y));
            int top = this.lblTitle.Bottom + space * 2;
            int left = margin;
            foreach (RoundButton2 button in new RoundButton2[] { this.btnNewPlaylist, this.btnRenamePlaylist, this.btnDeletePlaylist })
            {
                button.Location = new Point(left, top);
                // After the loop, left lies half a space past the last playlist button. Three
                // buttons 80 wide, with a margin of 24 and a space of 8, give left = 276.
                left = button.Right + space / 2;
            }
            // The list is at least as wide as its button row. In the example above that is 276 -
            // 24 = 252, which beats the scaled 200.
            int listWidth = Math.Max(DpiProcessor.GetScaledValue(200, ScaleXY.X), left - margin);
            int listTop = this.btnNewPlaylist.Bottom + space;
            // Math.Max keeps the list's height from going negative in a very small window.
            this.lstPlaylists.SetBounds(margin, listTop, listWidth, Math.Max(0, ClientSize.Height - listTop - space));
            int right = this.lstPlaylists.Right + margin;
            int width = Math.Max(0, ClientSize.Width - right - margin);
            // Asking for the preferred size at a fixed width gives the height the wrapped rows of
            // track buttons need.
            Size buttons = this.pnlTrackButtons.GetPreferredSize(new Size(width, 0));
            this.pnlTrackButtons.SetBounds(right, top, width, buttons.Height);
            int gridTop = this.pnlTrackButtons.Bottom + space;
            // The grid fills the rest of the right column below the button panel, with its height
            // kept at zero or more.
            this.gridTracks.SetBounds(right, gridTop, width, Math.Max(0, ClientSize.Height - gridTop - space));
        }

        /// <summary>
        /// Play comes first in the wrapping panel. The four columns start without headers, which
        /// OnLanguageChanged fills, and a name weight of 300 against the default 100 of the other
        /// three gives the name column half the width.
        /// </summary>
        private void InitializeComponent()
        {
            this.lblTitle = new Label();
            this.lstPlaylists = new ListBox();
            this.btnNewPlaylist = new RoundButton2();
            this.btnRenamePlaylist = new RoundButton2();
            this.btnDeletePlaylist = new RoundButton2();
            this.pnlTrackButtons = new FlowLayoutPanel();
            this.btnAddFiles = new RoundButton2();
            this.btnRemove = new RoundButton2();
            this.btnRecycle = new RoundButton2();
            this.btnRenameTrack = new RoundButton2();
            this.btnOpenFolder = new RoundButton2();
            this.btnEditTags = new RoundButton2();
            this.btnPlay = new RoundButton2();
            this.gridTracks = new DataGridViewPlayList();
            this.SuspendLayout();

            this.lblTitle.AutoSize = true;
            this.lblTitle.Name = "lblTitle";

            this.lstPlaylists.BorderStyle = BorderStyle.FixedSingle;
            this.lstPlaylists.IntegralHeight = false;
            this.lstPlaylists.Name = "lstPlaylists";
            this.lstPlaylists.SelectedIndexChanged += new EventHandler(this.lstPlaylists_SelectedIndexChanged);

            this.btnNewPlaylist.Name = "btnNewPlaylist";
            this.btnNewPlaylist.Click += new EventHandler(this.btnNewPlaylist_Click);
            this.btnRenamePlaylist.Name = "btnRenamePlaylist";
            this.btnRenamePlaylist.Click += new EventHandler(this.btnRenamePlaylist_Click);
            this.btnDeletePlaylist.Name = "btnDeletePlaylist";
            this.btnDeletePlaylist.Click += new EventHandler(this.btnDeletePlaylist_Click);

            this.btnAddFiles.Name = "btnAddFiles";
            this.btnAddFiles.Click += new EventHandler(this.btnAddFiles_Click);
            this.btnRemove.Name = "btnRemove";
            this.btnRemove.Click += new EventHandler(this.btnRemove_Click);
            this.btnRecycle.Name = "btnRecycle";
            this.btnRecycle.Click += new EventHandler(this.btnRecycle_Click);
            this.btnRenameTrack.Name = "btnRenameTrack";
            this.btnRenameTrack.Click += new EventHandler(this.btnRenameTrack_Click);
            this.btnOpenFolder.Name = "btnOpenFolder";
            this.btnOpenFolder.Click += new EventHandler(this.btnOpenFolder_Click);
            this.btnEditTags.Name = "btnEditTags";
            this.btnEditTags.Click += new EventHandler(this.btnEditTags_Click);
            this.btnPlay.Name = "btnPlay";
            this.btnPlay.Click += new EventHandler(this.btnPlay_Click);

            this.pnlTrackButtons.Name = "pnlTrackButtons";
            this.pnlTrackButtons.WrapContents = true;
            this.pnlTrackButtons.Controls.AddRange(new Control[] { this.btnPlay, this.btnAddFiles, this.btnRemove, this.btnRecycle, this.btnRenameTrack, this.btnOpenFolder, this.btnEditTags });

            this.gridTracks.Name = "gridTracks";
            SetUpList(this.gridTracks);
            this.gridTracks.MultiSelect = true;
            this.gridTracks.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill;
            this.gridTracks.BackgroundColor = Color.White;
            this.gridTracks.BorderStyle = BorderStyle.FixedSingle;
            this.gridTracks.Columns.Add("colName", "");
            this.gridTracks.Columns.Add("colDuration", "");
            this.gridTracks.Columns.Add("colSize", "");
            this.gridTracks.Columns.Add("colDate", "");
            this.gridTracks.Columns[0].FillWeight = 300;
            this.gridTracks.CellDoubleClick += new DataGridViewCellEventHandler(this.gridTracks_CellDoubleClick);

            this.Controls.Add(this.lblTitle);
            this.Controls.Add(this.btnNewPlaylist);
            this.Controls.Add(this.btnRenamePlaylist);
            this.Controls.Add(this.btnDeletePlaylist);
            this.Controls.Add(this.lstPlaylists);
            this.Controls.Add(this.pnlTrackButtons);
            this.Controls.Add(this.gridTracks);
            this.Name = "LibraryContent";
            this.ResumeLayout(false);
        }

        #endregion
    }
}
