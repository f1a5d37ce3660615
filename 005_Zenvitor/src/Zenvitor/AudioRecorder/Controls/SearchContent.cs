/*
 * The music search page. A keyword and a search type start Music.Start (part 009); the search
 * button stops a running search, and "load more" asks Music for the next page of the same keyword.
 * Music raises its events on its own threads: each found track gets its cover there
 * (Music.GetImage) and is then posted to this page as a row. A result plays through
 * PlayerProcessor (which finds its playable entry) and is downloaded through DownloadProcessor.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Threading;
using System.Windows.Forms;
using log4net;
using Zenvitor.AudioRecorder.Data;
using Zenvitor.AudioRecorder.Processors;
using Zenvitor.AudioRecorder.Resource;
using Zenvitor.CommUtilities;
using Zenvitor.SearchMusic;

namespace Zenvitor.AudioRecorder.Controls
{
    /// <summary>
    /// Music raises its events on threads other than the UI thread, and this page touches its
    /// controls only inside SafeInvokeCallback; the searching flag is read on both sides, which is
    /// why it is volatile.
    /// </summary>
    public class SearchContent : BaseContent
    {
        private static ILog log = LogManager.GetLogger(typeof(SearchContent));

        private Label lblTitle;
        private RoundTextBox txtKeyword;
        private RoundDropDownList cboType;
        private RoundButton2 btnSearch;
        private Label lblStatus;
        private DataGridView dgvResults;
        private RoundButton2 btnPlay;
        private RoundButton2 btnDownload;
        private RoundButton2 btnLoadMore;

        /// <summary>
        /// The search types offered; Album is left out, as Music.Start does nothing for it.
        /// </summary>
        private static readonly enumSearchMusicType[] searchTypes = { enumSearchMusicType.Track, enumSearchMusicType.Artist };

        /// <summary>
        /// True from Music.Start until onCompleted or Stop; events that come at other times are
        /// left of a stopped search and are dropped.
        /// </summary>
        private volatile bool searching = false;
        /// <summary>
        /// The keyword and type of the last search button click, so that "load more" repeats the
        /// same query; an empty lastKeyword means nothing has been searched yet, and load more then
        /// does nothing.
        /// </summary>
        private string lastKeyword = "";
        private enumSearchMusicType lastType = enumSearchMusicType.Track;

        /// <summary>
        /// Music.GetImage caches a cover in a file named after its address, and tracks of one album
        /// share it; one cover at a time keeps two threads from writing that file together.
        /// </summary>
        private readonly object imageLock = new object();

        public SearchContent()
        {
            InitializeComponent();
            // Load more stays disabled until a finished search reports that more results exist.
            this.btnLoadMore.Enabled = false;
        }

        #region public members

        /// <summary>
        /// True while a search or a "load more" runs.
        /// </summary>
        public bool IsSearching
        {
            get { return this.searching; }
        }

        #endregion

        #region BaseContent

        public override void OnInitialize()
        {
            base.OnInitialize();
            // Fills the texts and the type list before any search can read cboType's
            // SelectedIndex.
            OnLanguageChanged();
            // These are static events, so OnFormClosing removes each handler again; otherwise they
            // would keep this page alive and call into it after it closes.
            LanguageProcessor.LanguageChanged += OnLanguageChanged;
            Music.onFoundResult += OnMusicFoundResult;
            Music.onFoundTracks += OnMusicFoundTracks;
            Music.onCompleted += OnMusicCompleted;
            Music.onError += OnMusicError;
        }

        public override void OnFormClosing()
        {
            base.OnFormClosing();
            LanguageProcessor.LanguageChanged -= OnLanguageChanged;
            Music.onFoundResult -= OnMusicFoundResult;
            Music.onFoundTracks -= OnMusicFoundTracks;
            Music.onCompleted -= OnMusicCompleted;
            Music.onError -= OnMusicError;
            // A running search is stopped, so Music does not go on working after the page's
            // handlers are removed.
            if (this.searching)
            {
                Music.Stop();
            }
        }

        #endregion

        #region events

        private void btnSearch_Click(object sender, EventArgs e)
        {
            // While a search runs, this button acts as Stop. Clearing the flag makes the handlers
            // drop any events that Music still raises for the abandoned search.
            if (this.searching)
            {
                Music.Stop();
                SetSearching(false);
                this.btnLoadMore.Enabled = false;
                this.lblStatus.Text = "";
                return;
            }

            string keyword = this.txtKeyword.Text.Trim();
            // A blank keyword (Trim leaves nothing) only shows a message and starts no search.
            if (keyword.Length == 0)
            {
                this.lblStatus.Text = Lang.Get("SearchKeywordEmpty");
                return;
            }

            this.lastKeyword = keyword;
            // SelectedIndex is -1 when nothing is chosen; Math.Max turns that into 0, which is
            // Track.
            this.lastType = searchTypes[Math.Max(0, this.cboType.ComboBox.SelectedIndex)];
            // A new search replaces the list, while load more keeps it and appends to it.
            this.dgvResults.Rows.Clear();
            StartSearch(false);
        }

        private void btnLoadMore_Click(object sender, EventArgs e)
        {
            // Load more needs an earlier keyword and no running search. StartSearch(true) asks
            // Music for the next page of that keyword.
            if (!this.searching && this.lastKeyword.Length > 0)
            {
                StartSearch(true);
            }
        }

        private void btnPlay_Click(object sender, EventArgs e)
        {
            // Play needs a current row; its Tag holds the TrackItem stored by AddRows.
            if (this.dgvResults.CurrentRow != null)
            {
                PlayerProcessor.Play(new PlayTrackItem((TrackItem)this.dgvResults.CurrentRow.Tag));
            }
        }

        private void dgvResults_CellDoubleClick(object sender, DataGridViewCellEventArgs e)
        {
            // RowIndex is -1 for a double click on the column header, which is ignored.
            if (e.RowIndex >= 0)
            {
                PlayerProcessor.Play(new PlayTrackItem((TrackItem)this.dgvResults.Rows[e.RowIndex].Tag));
            }
        }

        private void btnDownload_Click(object sender, EventArgs e)
        {
            // SelectedRows is copied into a list so that it can be sorted by row index.
            List<DataGridViewRow> rows = new List<DataGridViewRow>();
            foreach (DataGridViewRow row in this.dgvResults.SelectedRows)
            {
                rows.Add(row);
            }
            // The grid lists the selection last-clicked first; downloads go in list order.
            rows.Sort((a, b) => a.Index.CompareTo(b.Index));
            foreach (DataGridViewRow row in rows)
            {
                DownloadProcessor.AddToDownload(new DownTrack((TrackItem)row.Tag), true);
            }
        }

        // Music raises these on its search thread and on the threads of its detail requests.
        private void OnMusicFoundResult(SearchResult result)
        {
            SafeInvokeCallback(() =>
            {
                // The check runs on the UI thread inside the callback, so a Stop that comes in the
                // meantime still wins.
                if (this.searching)
                {
                    this.lblStatus.Text = Lang.Get("Loading");
                }
            }, false);
        }

        private void OnMusicFoundTracks(TrackItem[] tracks)
        {
            // This is checked here on Music's thread and again in AddRows on the UI thread,
            // because a Stop can happen between the two checks.
            if (!this.searching || tracks == null)
            {
                return;
            }
            SafeInvokeCallback(() => AddRows(tracks), false);
            // The covers come on a thread of their own: Music's request threads are pool threads,
            // which a blocking download would hold up.
            new Thread(() => LoadCovers(tracks)) { IsBackground = true }.Start();
        }

        private void OnMusicCompleted(bool hasMoreResult)
        {
            SafeInvokeCallback(() =>
            {
                // A completion from a stopped search is ignored, so the cleared status and the
                // disabled load more stay as Stop left them.
                if (!this.searching)
                {
                    return;
                }
                SetSearching(false);
                // Music's hasMoreResult alone decides whether load more is offered.
                this.btnLoadMore.Enabled = hasMoreResult;
                // The count covers all pages loaded so far; for example, 20 rows from the first
                // page plus 15 from load more format SearchResultCount with 35.
                this.lblStatus.Text = this.dgvResults.Rows.Count == 0 ? Lang.Get("SearchNoResult") :
                    string.Format(Lang.Get("SearchResultCount"), this.dgvResults.Rows.Count);
            }, false);
        }

        private void OnMusicError(string errorMessage)
        {
            // The error is logged even for a stopped search; only the status line depends on
            // searching.
            log.WarnFormat("Music search error, {0}.", errorMessage);
            SafeInvokeCallback(() =>
            {
                if (this.searching)
                {
                    this.lblStatus.Text = string.Format("{0}: {1}", Lang.Get("Error"), errorMessage);
                }
            }, false);
        }

        #endregion

        #region search

        /// <summary>
        /// Shared by a new search and load more; load more stays disabled until OnMusicCompleted
        /// enables it again.
        /// </summary>
        private void StartSearch(bool loadMore)
        {
            SetSearching(true);
            this.btnLoadMore.Enabled = false;
            this.lblStatus.Text = Lang.Get("SearchSearching");
            Music.Start(this.lastKeyword, this.lastType, loadMore);
        }

        private void SetSearching(bool value)
        {
            this.searching = value;
            // The search button's caption follows the flag: Stop while searching, the search title
            // otherwise.
            this.btnSearch.CustomText = Lang.Get(value ? "Stop" : "SearchTitle");
        }

        /// <summary>
        /// One row per track, its cover empty until LoadCovers sets it; a track already listed
        /// (the same GUID) is not added again.
        /// </summary>
        private void AddRows(TrackItem[] tracks)
        {
            // Rows posted after a Stop are discarded.
            if (!this.searching)
            {
                return;
            }
            foreach (TrackItem track in tracks)
            {
                // FindRow compares GUIDs, so a track that comes again on a later page, or in
                // another detail reply, is listed once.
                if (FindRow(track) == null)
                {
                    // The first cell is the cover column, left null until LoadCovers fills it. A
                    // duration of 0 or less shows as empty text.
                    int index = this.dgvResults.Rows.Add(null, track.TrackName, track.ArtistName, track.AlbumName,
                        track.Duration > 0 ? TimeProcessor.SecondToShortFormattedTime(track.Duration) : "");
                    // The Tag carries the TrackItem that play, download and FindRow read back.
                    this.dgvResults.Rows[index].Tag = track;
                }
            }
        }

        /// <summary>
        /// Runs on its own background thread. Each cover is fetched under imageLock, one at a time,
        /// and then posted to the UI thread.
        /// </summary>
        private void LoadCovers(TrackItem[] tracks)
        {
            foreach (TrackItem track in tracks)
            {
                Image cover;
                lock (this.imageLock)
                {
                    cover = Music.GetImage(track);
                }
                SafeInvokeCallback(() =>
                {
                    // The row is looked up again by GUID on the UI thread, because a new search
                    // may have cleared the list since the cover was requested; a missing row drops
                    // the cover.
                    DataGridViewRow row = FindRow(track);
                    if (row != null)
                    {
                        row.Cells[this.colCover.Index].Value = cover;
                    }
                }, false);
            }
        }

        private DataGridViewRow FindRow(TrackItem track)
        {
            foreach (DataGridViewRow row in this.dgvResults.Rows)
            {
                // Rows are added only by AddRows, which sets a TrackItem as the Tag of each one,
                // so the cast holds. This is a linear scan over every row.
                if (((TrackItem)row.Tag).GUID == track.GUID)
                {
                    return row;
                }
            }
            return null;
        }

        #endregion

        #region display

        /// <summary>
        /// Runs at initialize and on each language change. It rebuilds the type list with the
        /// translated names and keeps the earlier selection.
        /// </summary>
        private void OnLanguageChanged()
        {
            this.lblTitle.Text = Lang.Get("SearchTitle");
            // Re-applies the search button's caption in the new language without changing the
            // searching state.
            SetSearching(this.searching);
            this.btnPlay.CustomText = Lang.Get("Play");
            this.btnDownload.CustomText = Lang.Get("AddToDownload");
            this.btnLoadMore.CustomText = Lang.Get("SearchLoadMore");
            // Saved before Clear, because clearing the items loses the selection.
            int selected = Math.Max(0, this.cboType.ComboBox.SelectedIndex);
            this.cboType.ComboBox.Items.Clear();
            foreach (enumSearchMusicType type in searchTypes)
            {
                this.cboType.ComboBox.Items.Add(Lang.Get("SearchType" + type));
            }
            this.cboType.ComboBox.SelectedIndex = selected;
            this.colTrack.HeaderText = Lang.Get("Title");
            this.colArtist.HeaderText = Lang.Get("CDRipperAuthor");
            this.colAlbum.HeaderText = Lang.Get("CDRipperAlbum");
            this.colDuration.HeaderText = Lang.Get("Duration");
        }

        /// <summary>
        /// Title at the top; keyword, type and search button in a row below it, the status line
        /// under them; the results fill the middle; play, download and "load more" at the bottom.
        /// </summary>
        protected override void OnLayout(LayoutEventArgs e)
        {
            base.OnLayout(e);
            // Layout can be raised before InitializeComponent has created the controls; until the
            // grid exists, there is nothing to place.
            if (this.dgvResults == null)
            {
                return;
            }
            int margin = DpiProcessor.GetScaledValue(24, ScaleXY.X);
            int space = DpiProcessor.GetScaledValue(12, ScaleXY.Y);
            this.lblTitle.Location = new Point(margin, space);

            int top = this.lblTitle.Bottom + space;
            // The top row is placed from the right: the search button at the margin, the type list
            // left of it, and the keyword box takes the remaining width, never below 0.
            this.btnSearch.Location = new Point(ClientSize.Width - margin - this.btnSearch.Width, top);
            this.cboType.Location = new Point(this.btnSearch.Left - space - this.cboType.Width, top);
            this.txtKeyword.SetBounds(margin, top, Math.Max(0, this.cboType.Left - space - margin), this.btnSearch.Height);
            this.lblStatus.SetBounds(margin, this.btnSearch.Bottom + space / 2, ClientSize.Width - margin * 2, this.lblStatus.PreferredHeight);

            // The bottom button row is placed first, so the grid can fill the height between it
            // and the status line.
            int bottom = ClientSize.Height - space - this.btnPlay.Height;
            this.btnPlay.Location = new Point(margin, bottom);
            this.btnDownload.Location = new Point(this.btnPlay.Right + space, bottom);
            this.btnLoadMore.Location = new Point(ClientSize.Width - margin - this.btnLoadMore.Width, bottom);
            // With space 12, a status line ending at 100 and bottom 500, the grid starts at 106
            // and is 500-12-100-6 = 382 high; Math.Max keeps the height at 0 in a window that is
            // too short.
            this.dgvResults.SetBounds(margin, this.lblStatus.Bottom + space / 2, ClientSize.Width - margin * 2,
                Math.Max(0, bottom - space - this.lblStatus.Bottom - space / 2));
        }

        #endregion

        #region Designer controls

        private DataGridViewImageColumn colCover;
        private DataGridViewTextBoxColumn colTrack;
        private DataGridViewTextBoxColumn colArtist;
        private DataGridViewTextBoxColumn colAlbum;
        private DataGridViewTextBoxColumn colDuration;

        private void InitializeComponent()
        {
            this.lblTitle = new Label();
            this.txtKeyword = new RoundTextBox();
            this.cboType = new RoundDropDownList();
            this.btnSearch = new RoundButton2();
            this.lblStatus = new Label();
            this.dgvResults = new DataGridView();
            this.colCover = new DataGridViewImageColumn();
            this.colTrack = new DataGridViewTextBoxColumn();
            this.colArtist = new DataGridViewTextBoxColumn();
            this.colAlbum = new DataGridViewTextBoxColumn();
            this.colDuration = new DataGridViewTextBoxColumn();
            this.btnPlay = new RoundButton2();
            this.btnDownload = new RoundButton2();
            this.btnLoadMore = new RoundButton2();
            this.SuspendLayout();

            this.lblTitle.AutoSize = true;
            this.lblTitle.Name = "lblTitle";
            this.lblTitle.Font = Fonts.Font14Bold;
            this.lblTitle.ForeColor = ResMgr.Table.ContentForeColor;

            this.txtKeyword.Name = "txtKeyword";
            this.txtKeyword.Font = Fonts.Font12;
            // Enter in the keyword box searches.
            this.txtKeyword.Controls[0].KeyDown += (s, e) =>
            {
                if (e.KeyCode == Keys.Enter && !this.searching)
                {
                    e.SuppressKeyPress = true;
                    btnSearch_Click(s, e);
                }
            };

            this.cboType.Name = "cboType";
            this.cboType.Font = Fonts.Font12;
            this.cboType.Size = DpiProcessor.GetScaledSize(120, 32);

            this.btnSearch.AutoWidth = false;
            this.btnSearch.ColorStyle = RoundButton2.ColorStyles.Blue;
            this.btnSearch.Solid = true;
            this.btnSearch.Name = "btnSearch";
            this.btnSearch.Size = DpiProcessor.GetScaledSize(110, 32);
            this.btnSearch.Click += new EventHandler(this.btnSearch_Click);

            this.lblStatus.AutoSize = false;
            this.lblStatus.Name = "lblStatus";
            this.lblStatus.Font = Fonts.Font11;
            this.lblStatus.ForeColor = ResMgr.Table.ContentForeColor;

            this.colCover.Name = "colCover";
            this.colCover.ImageLayout = DataGridViewImageCellLayout.Zoom;
            this.colCover.DefaultCellStyle.NullValue = null;
            this.colCover.HeaderText = "";
            this.colCover.Width = DpiProcessor.GetScaledValue(40, ScaleXY.X);
            this.colTrack.Name = "colTrack";
            this.colTrack.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill;
            this.colArtist.Name = "colArtist";
            this.colArtist.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill;
            this.colAlbum.Name = "colAlbum";
            this.colAlbum.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill;
            this.colDuration.Name = "colDuration";
            this.colDuration.Width = DpiProcessor.GetScaledValue(80, ScaleXY.X);

            this.dgvResults.Name = "dgvResults";
            SetUpList(this.dgvResults);
            this.dgvResults.ScrollBars = ScrollBars.Vertical;
            this.dgvResults.BackgroundColor = ResMgr.Table.MainListOddRowBackColor;
            this.dgvResults.BorderStyle = BorderStyle.None;
            this.dgvResults.RowTemplate.Height = DpiProcessor.GetScaledValue(36, ScaleXY.Y);
            this.dgvResults.Columns.AddRange(new DataGridViewColumn[] { this.colCover, this.colTrack, this.colArtist, this.colAlbum, this.colDuration });
            this.dgvResults.CellDoubleClick += new DataGridViewCellEventHandler(this.dgvResults_CellDoubleClick);

            foreach (RoundButton2 button in new RoundButton2[] { this.btnPlay, this.btnDownload, this.btnLoadMore })
            {
                button.AutoWidth = false;
                button.Size = DpiProcessor.GetScaledSize(140, 32);
            }
            this.btnPlay.Name = "btnPlay";
            this.btnPlay.Click += new EventHandler(this.btnPlay_Click);
            this.btnDownload.Name = "btnDownload";
            this.btnDownload.Click += new EventHandler(this.btnDownload_Click);
            this.btnLoadMore.Name = "btnLoadMore";
            this.btnLoadMore.Click += new EventHandler(this.btnLoadMore_Click);

            this.Controls.Add(this.lblTitle);
            this.Controls.Add(this.txtKeyword);
            this.Controls.Add(this.cboType);
            this.Controls.Add(this.btnSearch);
            this.Controls.Add(this.lblStatus);
            this.Controls.Add(this.dgvResults);
            this.Controls.Add(this.btnPlay);
            this.Controls.Add(this.btnDownload);
            this.Controls.Add(this.btnLoadMore);
            this.Name = "SearchContent";
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        #endregion
    }
}
