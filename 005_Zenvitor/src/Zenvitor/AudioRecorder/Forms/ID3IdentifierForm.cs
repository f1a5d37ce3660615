/*
 * The ID3 tag identifier dialog, opened from the Tools menu. Audio files are added to a list and
 * identified one after another on a worker thread through MusicIdentifyProcessor (part 001): each row
 * shows the title, artist and album found, or no match, and the selected row's cover. An unregistered
 * copy identifies while its trial lasts (3 identifications, counted by part 001); once it is used up
 * the trial reminder shows and, unless the copy gets registered there, identification stops. Write
 * tags saves the tags found into their files.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Threading;
using System.Windows.Forms;
using Zenvitor.AudioRecorder.Controls;
using Zenvitor.AudioRecorder.Processors;
using Zenvitor.CommUtilities;
using Zenvitor.Utils.ID3;

namespace Zenvitor.AudioRecorder.Forms
{
    public class ID3IdentifierForm : PopupFrameForm
    {
        private const int COL_TITLE = 1;
        private const int COL_ARTIST = 2;
        private const int COL_ALBUM = 3;
        private const int COL_STATUS = 4;

        private log4net.ILog log = log4net.LogManager.GetLogger(typeof(ID3IdentifierForm));

        private ListView lvFiles;
        private PictureBox picCover;
        private Label lblStatus;
        private RoundButton2 btnAdd;
        private RoundButton2 btnRemove;
        private RoundButton2 btnIdentify;
        private RoundButton2 btnSave;
        private RoundButton2 btnClose;

        /// <summary>
        /// True while the worker thread identifies; closing the dialog then lets it end after the
        /// current file.
        /// </summary>
        private volatile bool identifying = false;
        private volatile bool closing = false;

        /// <summary>
        /// The tag found for each file (a row's Tag holds its file path).
        /// </summary>
        private Dictionary<string, ID3Tag> found = new Dictionary<string, ID3Tag>();

        public ID3IdentifierForm()
        {
            InitializeComponent();
            OnLanguageChanged();
        }

        /// <summary>
        /// Adds a row for each existing file not yet in the list.
        /// </summary>
        public void AddFiles(string[] files)
        {
            foreach (string file in files ?? new string[0])
            {
                if (File.Exists(file) && FindRow(file) == null)
                {
                    var item = new ListViewItem(new string[] { Path.GetFileName(file), "", "", "", "" });
                    item.ToolTipText = file;
                    item.Tag = file;
                    lvFiles.Items.Add(item);
                }
            }
            UpdateButtons();
        }

        /// <summary>
        /// Identifies the rows that have no tag found yet, one after another on a worker thread.
        /// </summary>
        public void StartIdentify()
        {
            List<string> files = lvFiles.Items.Cast<ListViewItem>().Select(i => (string)i.Tag).Where(f => !found.ContainsKey(f)).ToList();
            if (identifying || files.Count == 0)
            {
                return;
            }

            identifying = true;
            lblStatus.Text = Lang.Get("Identifying");
            UpdateButtons();
            Thread thread = new Thread(new ThreadStart(() =>
            {
                bool trialEnded = false;
                foreach (string file in files)
                {
                    if (closing)
                    {
                        break;
                    }
                    // The trial is checked before each file, so the fourth one of an unregistered
                    // copy brings the reminder; registering there lets it go on.
                    if (!MusicIdentifyProcessor.CanIdentify && !MusicIdentifyProcessor.WarnTrial(this))
                    {
                        trialEnded = true;
                        break;
                    }
                    SafeBeginInvokeCallback(() => SetRow(file, null, Lang.Get("Identifying")));

                    ID3Tag tag = null;
                    try
                    {
                        tag = MusicIdentifyProcessor.IdentifyMusicFile(file, this);
                    }
                    catch (Exception ex)
                    {
                        log.ErrorFormat("Failed to identify file, {0}, {1}.", file, ex.Message);
                    }
                    SafeBeginInvokeCallback(() =>
                    {
                        if (tag != null)
                        {
                            found[file] = tag;
                        }
                        SetRow(file, tag, Lang.Get(tag != null ? "ID3Identified" : "ID3NoMatch"));
                        ShowSelectedCover();
                    });
                }

                SafeBeginInvokeCallback(() =>
                {
                    identifying = false;
                    lblStatus.Text = trialEnded ? Lang.Get("Limitations4") : "";
                    UpdateButtons();
                });
            }));
            thread.IsBackground = true;
            thread.Start();
        }

        /// <summary>
        /// Writes the tags found into their files; each row tells whether its file was written.
        /// </summary>
        public void WriteTags()
        {
            foreach (var pair in found)
            {
                bool saved = Zenvitor.Utils.ID3.Tag.SaveTag(pair.Key, pair.Value);
                if (!saved)
                {
                    log.ErrorFormat("Failed to save id3 tag to file, {0}.", pair.Key);
                }
                SetRow(pair.Key, pair.Value, Lang.Get(saved ? "ID3TagsWritten" : "Failed"));
            }
        }

        protected override void OnFormClosing(FormClosingEventArgs e)
        {
            closing = true;
            base.OnFormClosing(e);
        }

        private void SetRow(string file, ID3Tag tag, string status)
        {
            ListViewItem item = FindRow(file);
            if (item == null)
            {
                return;
            }
            if (tag != null)
            {
                item.SubItems[COL_TITLE].Text = tag.Title ?? "";
                item.SubItems[COL_ARTIST].Text = tag.Performer ?? "";
                item.SubItems[COL_ALBUM].Text = tag.Album ?? "";
            }
            item.SubItems[COL_STATUS].Text = status;
        }

        private ListViewItem FindRow(string file)
        {
            return lvFiles.Items.Cast<ListViewItem>().FirstOrDefault(i => (string)i.Tag == file);
        }

        private void ShowSelectedCover()
        {
            ID3Tag tag;
            ListViewItem item = lvFiles.SelectedItems.Count > 0 ? lvFiles.SelectedItems[0] : null;
            picCover.Image = item != null && found.TryGetValue((string)item.Tag, out tag) && tag.Pictures != null && tag.Pictures.Length > 0
                ? tag.Pictures[0] : null;
        }

        private void UpdateButtons()
        {
            btnAdd.Enabled = btnRemove.Enabled = !identifying;
            btnIdentify.Enabled = !identifying && lvFiles.Items.Count > 0;
            btnSave.Enabled = !identifying && found.Count > 0;
        }

        #region control events
        private void btnAdd_Click(object sender, EventArgs e)
        {
            AddFiles(ID3EditProcessor.BrowseAudioFiles(this));
        }

        private void btnRemove_Click(object sender, EventArgs e)
        {
            foreach (ListViewItem item in lvFiles.SelectedItems.Cast<ListViewItem>().ToList())
            {
                found.Remove((string)item.Tag);
                lvFiles.Items.Remove(item);
            }
            ShowSelectedCover();
            UpdateButtons();
        }

        private void btnIdentify_Click(object sender, EventArgs e)
        {
            StartIdentify();
        }

        private void btnSave_Click(object sender, EventArgs e)
        {
            WriteTags();
        }

        private void btnClose_Click(object sender, EventArgs e)
        {
            Close();
        }
        #endregion

        private void OnLanguageChanged()
        {
            Text = Lang.Get("ID3TagsTagsIdentify");
            lvFiles.Columns[0].Text = Lang.Get("File");
            lvFiles.Columns[COL_TITLE].Text = Lang.Get("Title");
            lvFiles.Columns[COL_ARTIST].Text = Lang.Get("CDRipperAuthor");
            lvFiles.Columns[COL_ALBUM].Text = Lang.Get("CDRipperAlbum");
            lvFiles.Columns[COL_STATUS].Text = Lang.Get("Status");
            btnAdd.CustomText = Lang.Get("Add") + "...";
            btnRemove.CustomText = Lang.Get("Remove");
            btnIdentify.CustomText = Lang.Get("ID3Identify");
            btnSave.CustomText = Lang.Get("ID3WriteTags");
            btnClose.CustomText = Lang.Get("Close");
        }

        #region Designer controls
        /// <summary>
        /// The file list with the cover of the selected file beside it, the status below, then the
        /// buttons.
        /// </summary>
        private void InitializeComponent()
        {
            this.SuspendLayout();
            this.lvFiles = new ListView() { Name = "lvFiles", Dock = DockStyle.Fill, View = View.Details, FullRowSelect = true, HideSelection = false, ShowItemToolTips = true };
            this.lvFiles.Columns.Add("File", DpiProcessor.GetScaledValue(130, ScaleXY.X));
            this.lvFiles.Columns.Add("Title", DpiProcessor.GetScaledValue(110, ScaleXY.X));
            this.lvFiles.Columns.Add("Artist", DpiProcessor.GetScaledValue(90, ScaleXY.X));
            this.lvFiles.Columns.Add("Album", DpiProcessor.GetScaledValue(90, ScaleXY.X));
            this.lvFiles.Columns.Add("Status", DpiProcessor.GetScaledValue(90, ScaleXY.X));
            this.lvFiles.SelectedIndexChanged += (s, e) => ShowSelectedCover();
            this.picCover = new PictureBox()
            {
                Name = "picCover",
                Dock = DockStyle.Right,
                Width = DpiProcessor.GetScaledValue(160, ScaleXY.X),
                SizeMode = PictureBoxSizeMode.Zoom,
                BorderStyle = BorderStyle.FixedSingle,
            };
            this.lblStatus = new Label() { Name = "lblStatus", Dock = DockStyle.Bottom, Height = DpiProcessor.GetScaledValue(24, ScaleXY.Y), TextAlign = ContentAlignment.MiddleLeft };
            this.btnAdd = DialogLayout.NewButton("btnAdd", this.btnAdd_Click);
            this.btnRemove = DialogLayout.NewButton("btnRemove", this.btnRemove_Click);
            this.btnIdentify = DialogLayout.NewButton("btnIdentify", this.btnIdentify_Click);
            this.btnIdentify.ColorStyle = RoundButton2.ColorStyles.Blue;
            this.btnSave = DialogLayout.NewButton("btnSave", this.btnSave_Click);
            this.btnSave.ColorStyle = RoundButton2.ColorStyles.Blue;
            this.btnClose = DialogLayout.NewButton("btnClose", this.btnClose_Click);

            var top = new FlowLayoutPanel() { Dock = DockStyle.Top, AutoSize = true, WrapContents = false };
            top.Controls.AddRange(new Control[] { this.btnAdd, this.btnRemove });
            var buttons = DialogLayout.NewButtonRow(this.btnClose, this.btnSave, this.btnIdentify);

            this.Controls.Add(this.lvFiles);
            this.Controls.Add(this.picCover);
            this.Controls.Add(top);
            this.Controls.Add(this.lblStatus);
            this.Controls.Add(buttons);
            this.ClientSize = DpiProcessor.GetScaledSize(720, 420);
            this.StartPosition = FormStartPosition.CenterParent;
            this.Name = "ID3IdentifierForm";
            this.ResumeLayout(false);
            UpdateButtons();
        }
        #endregion
    }
}
