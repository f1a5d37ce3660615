/*
 * The radio page. The genre, language and country lists come from part 004 (RadioSearch); a search
 * sends the keyword, with the chosen genre's name added to it, and the chosen language and country
 * to RadioSearch.Search on a worker thread, which also fetches each station's logo
 * (RadioStation.GetImage). The stations are then listed with their logos, names and origins; a
 * station plays through PlayerProcessor, which asks RadioStation.GetPlaybackableUrl for its stream.
 */
using System;
using System.Drawing;
using System.Threading;
using System.Windows.Forms;
using log4net;
using Zenvitor.AudioRecorder.Data;
using Zenvitor.AudioRecorder.Processors;
using Zenvitor.AudioRecorder.Resource;
using Zenvitor.CommUtilities;
using Zenvitor.Radio;

namespace Zenvitor.AudioRecorder.Controls
{
    /// <summary>
    /// The page keeps no station list of its own: each station lives in the Tag of its grid row,
    /// and the three arrays below map the drop-down positions back to items.
    /// </summary>
    public class RadioContent : BaseContent
    {
        private static ILog log = LogManager.GetLogger(typeof(RadioContent));

        private Label lblTitle;
        private RoundDropDownList cboGenre;
        private RoundDropDownList cboLanguage;
        private RoundDropDownList cboCountry;
        private RoundTextBox txtKeyword;
        private RoundButton2 btnSearch;
        private Label lblStatus;
        private DataGridView dgvStations;
        private RoundButton2 btnPlay;

        /// <summary>
        /// The items of the three lists, after the first entry ("all"), which is no filter.
        /// </summary>
        private BaseInfo[] genres = new BaseInfo[0];
        private BaseInfo[] languages = new BaseInfo[0];
        private BaseInfo[] countries = new BaseInfo[0];

        /// <summary>
        /// Counts the searches; a search that ends after a newer one started is not shown.
        /// </summary>
        private int searchNumber = 0;

        public RadioContent()
        {
            InitializeComponent();
        }

        #region public members

        /// <summary>
        /// True while a search runs.
        /// </summary>
        public bool IsSearching { get; private set; }

        #endregion

        #region BaseContent

        public override void OnInitialize()
        {
            base.OnInitialize();
            // The lists are loaded before OnLanguageChanged runs, because FillList builds the
            // drop-down entries from these arrays.
            this.genres = RadioSearch.GetGenreList();
            this.languages = RadioSearch.GetLangList();
            this.countries = RadioSearch.GetCountryList();
            OnLanguageChanged();
            // The handler is removed again in OnFormClosing, so the static event stops holding
            // this page once its form closes.
            LanguageProcessor.LanguageChanged += OnLanguageChanged;
        }

        public override void OnFormClosing()
        {
            base.OnFormClosing();
            LanguageProcessor.LanguageChanged -= OnLanguageChanged;
        }

        #endregion

        #region events

        private void btnSearch_Click(object sender, EventArgs e)
        {
            BaseInfo genre = Selected(this.cboGenre, this.genres);
            BaseInfo language = Selected(this.cboLanguage, this.languages);
            BaseInfo country = Selected(this.cboCountry, this.countries);
            // For example, text " jazz " with genre Rock gives "jazz Rock"; empty text with Rock
            // gives "Rock"; empty text with no genre gives "".
            string keyword = (this.txtKeyword.Text.Trim() + " " + (genre != null ? genre.Name : "")).Trim();
            string languageId = language != null ? language.ID : "";
            string countryId = country != null ? country.ID : "";

            // An empty request returns before searchNumber changes, so a search already running is
            // still shown when it ends.
            if (keyword.Length == 0 && languageId.Length == 0 && countryId.Length == 0)
            {
                this.lblStatus.Text = Lang.Get("RadioSearchEmpty");
                return;
            }

            // The number is taken before the thread starts and captured by the lambda; ShowResult
            // compares it with the field to spot a newer search.
            int number = ++this.searchNumber;
            IsSearching = true;
            this.dgvStations.Rows.Clear();
            this.lblStatus.Text = Lang.Get("SearchSearching");
            new Thread(() =>
            {
                RadioStation result = RadioSearch.Search(keyword, languageId, countryId);
                // A null page or a null Items array becomes an empty array, so the logo loop and
                // the row loop in ShowResult run zero times.
                StationInfo[] stations = result != null && result.Items != null ? result.Items : new StationInfo[0];
                Image[] logos = new Image[stations.Length];
                for (int i = 0; i < stations.Length; i++)
                {
                    // Logos are fetched one after another on this worker thread, so the page stays
                    // responsive while they load.
                    logos[i] = RadioStation.GetImage(stations[i].ID, stations[i].Image);
                }
                // The lists and the logos are handed to ShowResult through SafeInvokeCallback,
                // which is the only place the grid is filled.
                SafeInvokeCallback(() => ShowResult(number, result, stations, logos), false);
            }) { IsBackground = true }.Start();
        }

        private void btnPlay_Click(object sender, EventArgs e)
        {
            if (this.dgvStations.CurrentRow != null)
            {
                // CurrentRow is null while the grid is empty; each row that exists got its
                // StationInfo Tag in ShowResult.
                PlayerProcessor.Play(new PlayStationInfo((StationInfo)this.dgvStations.CurrentRow.Tag));
            }
        }

        private void dgvStations_CellDoubleClick(object sender, DataGridViewCellEventArgs e)
        {
            // A double-click on the column header gives RowIndex -1, which is ignored.
            if (e.RowIndex >= 0)
            {
                PlayerProcessor.Play(new PlayStationInfo((StationInfo)this.dgvStations.Rows[e.RowIndex].Tag));
            }
        }

        #endregion

        #region display

        private void ShowResult(int number, RadioStation result, StationInfo[] stations, Image[] logos)
        {
            // Example: search 1 starts, then search 2 makes searchNumber 2; search 1 ends with 1
            // != 2 and is dropped, so the grid cleared for search 2 stays empty until search 2
            // ends.
            if (number != this.searchNumber)
            {
                return;
            }
            IsSearching = false;
            for (int i = 0; i < stations.Length; i++)
            {
                // The values follow the column order set in InitializeComponent: logo, name,
                // origin.
                int index = this.dgvStations.Rows.Add(logos[i], stations[i].Name, stations[i].From);
                this.dgvStations.Rows[index].Tag = stations[i];
            }
            if (result == null)
            {
                log.Warn("The radio directory gave no result page.");
                this.lblStatus.Text = Lang.Get("RadioSearchFailed");
            }
            else
            {
                // The larger count wins: TotalCount 0 with 20 rows shows 20, and TotalCount 350
                // with 20 rows shows 350.
                this.lblStatus.Text = stations.Length == 0 ? Lang.Get("RadioNoResult") :
                    string.Format(Lang.Get("RadioResultCount"), Math.Max(result.TotalCount, stations.Length));
            }
        }

        /// <summary>
        /// The item chosen in a list, or null for its first entry ("all").
        /// </summary>
        private static BaseInfo Selected(RoundDropDownList list, BaseInfo[] items)
        {
            // The first entry ("all") gives -1 and no selection gives -2; both, like an index past
            // the array, return null.
            int index = list.ComboBox.SelectedIndex - 1;
            return index >= 0 && index < items.Length ? items[index] : null;
        }

        private static void FillList(RoundDropDownList list, string allText, BaseInfo[] items)
        {
            // The previous position is kept across a language change; -1 (nothing chosen) becomes
            // 0, the "all" entry.
            int selected = Math.Max(0, list.ComboBox.SelectedIndex);
            list.ComboBox.Items.Clear();
            list.ComboBox.Items.Add(allText);
            foreach (BaseInfo item in items)
            {
                list.ComboBox.Items.Add(item.Name);
            }
            // The list holds items.Length + 1 entries, so items.Length is the last one; for
            // example, a kept position 5 with 3 items selects 3.
            list.ComboBox.SelectedIndex = Math.Min(selected, items.Length);
        }

        private void OnLanguageChanged()
        {
            this.lblTitle.Text = Lang.Get("Radio");
            FillList(this.cboGenre, Lang.Get("RadioAllGenres"), this.genres);
            FillList(this.cboLanguage, Lang.Get("RadioAllLanguages"), this.languages);
            FillList(this.cboCountry, Lang.Get("RadioAllCountries"), this.countries);
            this.btnSearch.CustomText = Lang.Get("SearchTitle");
            this.btnPlay.CustomText = Lang.Get("Play");
            this.colName.HeaderText = Lang.Get("Title");
            this.colFrom.HeaderText = Lang.Get("RadioFrom");
        }

        /// <summary>
        /// Title at the top; the three lists in a row, the keyword and the search button in the
        /// next; the status line; the stations fill the rest above the play button.
        /// </summary>
        protected override void OnLayout(LayoutEventArgs e)
        {
            base.OnLayout(e);
            // OnLayout can be raised before InitializeComponent has created the controls; until
            // then there is nothing to place.
            if (this.dgvStations == null)
            {
                return;
            }
            int margin = DpiProcessor.GetScaledValue(24, ScaleXY.X);
            int space = DpiProcessor.GetScaledValue(12, ScaleXY.Y);
            this.lblTitle.Location = new Point(margin, space);

            int top = this.lblTitle.Bottom + space;
            // The three lists share the width left after both margins and two gaps: with margin
            // 24, space 12 and width 600, each gets (600 - 48 - 24) / 3 = 176.
            int width = (ClientSize.Width - margin * 2 - space * 2) / 3;
            int left = margin;
            foreach (RoundDropDownList list in new RoundDropDownList[] { this.cboGenre, this.cboLanguage, this.cboCountry })
            {
                // The lists take the search button's height so both rows line up.
                list.SetBounds(left, top, Math.Max(0, width), this.btnSearch.Height);
                left += width + space;
            }

            top = this.cboGenre.Bottom + space;
            this.btnSearch.Location = new Point(ClientSize.Width - margin - this.btnSearch.Width, top);
            // The keyword box runs from the left margin to one gap before the search button, which
            // is right-aligned.
            this.txtKeyword.SetBounds(margin, top, Math.Max(0, this.btnSearch.Left - space - margin), this.btnSearch.Height);
            this.lblStatus.SetBounds(margin, this.btnSearch.Bottom + space / 2, ClientSize.Width - margin * 2, this.lblStatus.PreferredHeight);

            // The play button is anchored to the bottom first, because the grid's height is what
            // remains between the status line and that button.
            int bottom = ClientSize.Height - space - this.btnPlay.Height;
            this.btnPlay.Location = new Point(margin, bottom);
            this.dgvStations.SetBounds(margin, this.lblStatus.Bottom + space / 2, ClientSize.Width - margin * 2,
                Math.Max(0, bottom - space - this.lblStatus.Bottom - space / 2));
        }

        #endregion

        #region Designer controls

        private DataGridViewImageColumn colLogo;
        private DataGridViewTextBoxColumn colName;
        private DataGridViewTextBoxColumn colFrom;

        /// <summary>
        /// The columns must stay in the order logo, name, origin, since ShowResult adds row values
        /// by position.
        /// </summary>
        private void InitializeComponent()
        {
            this.lblTitle = new Label();
            this.cboGenre = new RoundDropDownList();
            this.cboLanguage = new RoundDropDownList();
            this.cboCountry = new RoundDropDownList();
            this.txtKeyword = new RoundTextBox();
            this.btnSearch = new RoundButton2();
            this.lblStatus = new Label();
            this.dgvStations = new DataGridView();
            this.colLogo = new DataGridViewImageColumn();
            this.colName = new DataGridViewTextBoxColumn();
            this.colFrom = new DataGridViewTextBoxColumn();
            this.btnPlay = new RoundButton2();
            this.SuspendLayout();

            this.lblTitle.AutoSize = true;
            this.lblTitle.Name = "lblTitle";
            this.lblTitle.Font = Fonts.Font14Bold;
            this.lblTitle.ForeColor = ResMgr.Table.ContentForeColor;

            this.cboGenre.Name = "cboGenre";
            this.cboLanguage.Name = "cboLanguage";
            this.cboCountry.Name = "cboCountry";
            foreach (RoundDropDownList list in new RoundDropDownList[] { this.cboGenre, this.cboLanguage, this.cboCountry })
            {
                list.Font = Fonts.Font12;
            }

            this.txtKeyword.Name = "txtKeyword";
            this.txtKeyword.Font = Fonts.Font12;
            // Enter in the keyword box searches.
            this.txtKeyword.Controls[0].KeyDown += (s, e) =>
            {
                if (e.KeyCode == Keys.Enter)
                {
                    e.SuppressKeyPress = true;
                    btnSearch_Click(s, e);
                }
            };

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

            this.colLogo.Name = "colLogo";
            this.colLogo.ImageLayout = DataGridViewImageCellLayout.Zoom;
            this.colLogo.DefaultCellStyle.NullValue = null;
            this.colLogo.HeaderText = "";
            this.colLogo.Width = DpiProcessor.GetScaledValue(48, ScaleXY.X);
            this.colName.Name = "colName";
            this.colName.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill;
            this.colFrom.Name = "colFrom";
            this.colFrom.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill;

            this.dgvStations.Name = "dgvStations";
            SetUpList(this.dgvStations);
            this.dgvStations.MultiSelect = false;
            this.dgvStations.ScrollBars = ScrollBars.Vertical;
            this.dgvStations.BackgroundColor = ResMgr.Table.MainListOddRowBackColor;
            this.dgvStations.BorderStyle = BorderStyle.None;
            this.dgvStations.RowTemplate.Height = DpiProcessor.GetScaledValue(48, ScaleXY.Y);
            this.dgvStations.Columns.AddRange(new DataGridViewColumn[] { this.colLogo, this.colName, this.colFrom });
            this.dgvStations.CellDoubleClick += new DataGridViewCellEventHandler(this.dgvStations_CellDoubleClick);

            this.btnPlay.AutoWidth = false;
            this.btnPlay.Name = "btnPlay";
            this.btnPlay.Size = DpiProcessor.GetScaledSize(140, 32);
            this.btnPlay.Click += new EventHandler(this.btnPlay_Click);

            this.Controls.Add(this.lblTitle);
            this.Controls.Add(this.cboGenre);
            this.Controls.Add(this.cboLanguage);
            this.Controls.Add(this.cboCountry);
            this.Controls.Add(this.txtKeyword);
            this.Controls.Add(this.btnSearch);
            this.Controls.Add(this.lblStatus);
            this.Controls.Add(this.dgvStations);
            this.Controls.Add(this.btnPlay);
            this.Name = "RadioContent";
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        #endregion
    }
}
