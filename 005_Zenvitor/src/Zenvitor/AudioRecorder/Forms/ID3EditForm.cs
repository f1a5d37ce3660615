/*
 * Shows the tags of one audio file and writes edits back to that file. Assigning TrackFile reloads
 * the tag from disk through UpdateFileInfo, which fills the fields and picture and enables the
 * edit panel, Clear and Save only while a file is loaded. Save copies the fields into the loaded
 * tag object, writes it to the file, and then mirrors artist, album and year into the Track and
 * sets Saved. The cleared flag ties Clear to Save: if Clear was pressed and every field is still
 * empty, Save removes the whole tag instead of writing an empty one. Loading another file resets
 * that flag.
 */
using Zenvitor.AudioRecorder.Resource;
using System;
using System.Linq;
using System.Windows.Forms;
using System.Drawing;
using Zenvitor.AudioRecorder.Controls;
using Zenvitor.AudioRecorder.Data;
using System.IO;
using Zenvitor.AudioRecorder.Processors;
using Zenvitor.Utils.ID3;


namespace Zenvitor.AudioRecorder.Forms
{
    public partial class ID3EditForm : PopupFrameForm
    {
        private log4net.ILog log = log4net.LogManager.GetLogger(typeof(ID3EditForm));

        private Track trackFile;
        /// <summary>
        /// Tag read from the current file; SaveId3Tags edits this same object in place and, after a
        /// successful write, assigns it to the Track.
        /// </summary>
        private ID3Tag id3Tag;

        /// <summary>
        /// Set by Clear and reset when a file is loaded; with NothingInput it decides whether Save
        /// removes the tag or writes it.
        /// </summary>
        private bool cleared = false;

        public Track TrackFile
        {
            get
            {
                return trackFile;
            }
            set
            {
                // The file is reloaded only when a different value is assigned, so reassigning the
                // current track keeps unsaved edits in the fields.
                if (trackFile != value)
                {
                    trackFile = value;
                    UpdateFileInfo();
                }
            }
        }

        /// <summary>
        /// Becomes true only after a successful write in SaveId3Tags and is otherwise left false.
        /// </summary>
        public bool Saved { get; set; }

        public ID3EditForm()
        {
            InitializeComponent();

            this.btnLoadFile.AutoWidth = true;
            // With AutoWidth on, the button sizes to its text but never drops below 120 pixels
            // scaled for DPI.
            this.btnLoadFile.MinWidth = DpiProcessor.GetScaledValue(120, ScaleXY.X);

            LoadVisualStyles();
      
            OnLanguageChanged();
            // Runs with no file loaded, so the fields are empty and editing, Clear and Save start
            // disabled.
            UpdateFileInfo();
        }


        protected override void OnLoad(EventArgs e)
        {
            base.OnLoad(e);

            LoadGenres();
        }

        private void btnLoadFile_Click(object sender, EventArgs e)
        {
            var filePath = ID3EditProcessor.BrowseAudioFile(this);

            // A cancelled picker gives a null or empty path, which File.Exists rejects, so the
            // current file stays loaded.
            if (File.Exists(filePath))
            {
                this.TrackFile = new Track(filePath);
                // Reset after the setter has loaded fresh values, so a Clear on the previous file
                // cannot turn the next Save into a removal.
                cleared = false;
            }
        }

        private void btnClearImg_Click(object sender, EventArgs e)
        {
            picImg.Image = null;
        }

        private void btnAddImg_Click(object sender, EventArgs e)
        {
            var filePath = ID3EditProcessor.BrowseImageFile(this);

            if (string.IsNullOrEmpty(filePath)) return;

            try
            {
                picImg.Image = Image.FromStream(new MemoryStream(File.ReadAllBytes(filePath)));

            }
            catch (Exception ex)
            {
                // A file that fails to load leaves no cover rather than the previous picture.
                picImg.Image = null;

                log.ErrorFormat(@"Failed to load image from file, {0}, {1}.", 
                    filePath, ex.Message);
            }

        }

        private void btnClear_Click(object sender, EventArgs e)
        {
            // Only the fields are emptied; the file is unchanged until Save.
            this.txtYear.Text = this.txtArtist.Text = this.txtAlbum.Text = this.txtTitle.Text = 
                this.cboGenre.Text = "";
            this.picImg.Image = null;

            cleared = true;
        }


        private void RemoveID3Tag()
        {
            if (this.TrackFile == null) return;

            if (!Zenvitor.Utils.ID3.Tag.RemoveTag(this.TrackFile.FullPath))
            {
                log.ErrorFormat(@"Failed to clear id3 tag of file, {0}.", this.TrackFile.FullPath);

                return;
            }

            // The Track's artist, album and year are blanked to match the file.
            this.TrackFile.Artist = "";
            this.TrackFile.Album = "";
            this.TrackFile.Year = "";

            MessageBoxForm.Show(this, 
                CommUtilities.Lang.Get("ID3TagsSuccess"), CommUtilities.Lang.Get("ID3"),
                MessageBoxButtons.OK, MessageBoxIcon.Information);
        }
   

        private void SaveId3Tags()
        {
            if (null == this.id3Tag || null == this.TrackFile) return;

            this.id3Tag.Title = this.txtTitle.Text;
            this.id3Tag.Performer = this.txtArtist.Text;
            this.id3Tag.Album = this.txtAlbum.Text;
            this.id3Tag.Genre = this.cboGenre.Text;

            // An existing album artist is kept; only a missing one is filled from the artist
            // field.
            if (string.IsNullOrEmpty(id3Tag.AlbumArtist))
            {
                this.id3Tag.AlbumArtist = this.id3Tag.Performer;
            }

            uint year;

            // For example, "1999" stores 1999, while blank, "abc" or "-5" store 0, which
            // UpdateFileInfo and the Track update both show as empty.
            if (!string.IsNullOrEmpty(this.txtYear.Text) && uint.TryParse(this.txtYear.Text, out year))
            {
                this.id3Tag.Year = year;
            }
            else
            {
                this.id3Tag.Year = 0;
            }



            if (this.picImg.Image == null)
            {
                this.id3Tag.Pictures = null;
            }
            else
            {
                // The one picture shown replaces every picture the tag held, so a file with
                // several covers keeps only this one.
                this.id3Tag.Pictures = new System.Drawing.Image[] { this.picImg.Image };
            }

            // On failure this returns before the Track or Saved change, so the Track keeps its old
            // values.
            if (!Zenvitor.Utils.ID3.Tag.SaveTag(this.TrackFile.FullPath, this.id3Tag))
            {
                log.ErrorFormat(@"Failed to save id3 tag to file, {0}.", TrackFile.FullPath);

                return;
            }

            this.TrackFile.ID3 = this.id3Tag;
            this.TrackFile.Artist = this.id3Tag.Performer;
            this.TrackFile.Album = this.id3Tag.Album;
            this.TrackFile.Year = id3Tag.Year > 0 ? id3Tag.Year.ToString() : "";
            
            Saved = true;

            MessageBoxForm.Show(this,
                CommUtilities.Lang.Get("ID3TagsSuccess"), CommUtilities.Lang.Get("ID3"),
                MessageBoxButtons.OK, MessageBoxIcon.Information);
        }

        private void btnSave_Click(object sender, EventArgs e)
        {
            if (null == this.id3Tag || null == this.TrackFile) return;

            // The result of the trial warning is not checked, so the save below runs either way.
            if (!RegisterMgr.IsRegistered)
            {
                TrialReminderForm.WarnTrial(this, true, -1, false);
            }

            // Both conditions are needed: typing again after Clear saves normally, and empty
            // fields without a Clear, such as for a file without tags, write an empty tag rather
            // than remove it.
            if (cleared && NothingInput())
            {
                RemoveID3Tag();

                return;
            }

            SaveId3Tags();
        }

        private void btnClose_Click(object sender, EventArgs e)
        {
            this.Close();
        }



        private void LoadGenres()
        {
            this.cboGenre.SetItems(Genres.Audio);
        }

        private void UpdateFileInfo()
        {
            UpdateTitleText();

            if (TrackFile != null)
            {
                this.id3Tag = Zenvitor.Utils.ID3.Tag.GetTag(TrackFile.FullPath, true);
            }

            this.txtTitle.Text = null == id3Tag ? "" : id3Tag.Title;
            this.txtArtist.Text = null == id3Tag ? "" : id3Tag.Performer;
            this.txtAlbum.Text = null == id3Tag ? "" : id3Tag.Album;
            // A year of 0 means none and is shown as an empty box.
            this.txtYear.Text = null == id3Tag || id3Tag.Year <= 0 ? "" : id3Tag.Year.ToString();
            this.cboGenre.Text = null == id3Tag ? "" : id3Tag.Genre;

            this.picImg.Image = (null != id3Tag && null != id3Tag.Pictures && id3Tag.Pictures.Length > 0) ? 
                id3Tag.Pictures[0] : null;

            // All three are enabled exactly while a file is loaded.
            this.pnlEdit.Enabled = this.btnClear.Enabled = this.btnSave.Enabled = null != TrackFile;
        }


        private bool NothingInput()
        {
            return this.txtYear.Text == "" && this.txtArtist.Text == "" && this.txtAlbum.Text == "" &&
                txtTitle.Text == "" && this.cboGenre.Text == "" && picImg.Image == null;
        }


        private void LoadVisualStyles()
        {
            var res = ResMgr.Table;

            this.pnlEdit.ForeColor = res.ContentForeColor;

            this.btnAddImg.SetImages(res.ID3ImageAddNormal, res.ID3ImageAddHover, res.ID3ImageAddDown);
            this.btnClearImg.SetImages(res.ID3ImageClearNormal, res.ID3ImageClearHover, 
                res.ID3ImageClearDown);
        }


        private void UpdateLayout()
        {
            this.SuspendLayout();

            // Centres each label vertically on its input; for example, a 24 pixel box and a 17
            // pixel label give an offset of (24 - 17) / 2 = 3 after integer division.
            this.lblTitle.Top = this.txtTitle.Top + (this.txtTitle.Height - this.lblTitle.PreferredHeight) / 2;
            this.lblArtist.Top = this.txtArtist.Top + (this.txtArtist.Height - this.lblArtist.PreferredHeight) / 2;
            this.lblAlbum.Top = this.txtAlbum.Top + (this.txtAlbum.Height - this.lblAlbum.PreferredHeight) / 2;
            this.lblYear.Top = this.txtYear.Top + (this.txtYear.Height - this.lblYear.PreferredHeight) / 2;
            this.lblGenre.Top = this.cboGenre.Top + (this.cboGenre.Height - this.lblGenre.PreferredHeight) / 2;

            this.ResumeLayout();
        }


        private void UpdateTitleText()
        {
            if (TrackFile == null)
            {
                this.Text = CommUtilities.Lang.Get("ID3");
            }
            else
            {
                // The localized caption is followed by the file name, so the window shows which
                // file is being edited.
                this.Text = string.Format(@"{0} - {1}", CommUtilities.Lang.Get("ID3"), TrackFile.FileName);
            }
        }

        private void OnLanguageChanged()
        {
            UpdateTitleText();

            this.lblTitle.Text = CommUtilities.Lang.Get("Title");
            this.lblArtist.Text = CommUtilities.Lang.Get("CDRipperAuthor");
            this.lblAlbum.Text = CommUtilities.Lang.Get("CDRipperAlbum");
            this.lblYear.Text = CommUtilities.Lang.Get("CDRipperYear");
            this.lblGenre.Text = CommUtilities.Lang.Get("CDRipperGenre");
            this.lblArtwork.Text = CommUtilities.Lang.Get("AlbumArtwork");

            this.btnLoadFile.CustomText = CommUtilities.Lang.Get("EditormenuLoadFile") + @"...";
            this.btnClear.CustomText = CommUtilities.Lang.Get("Clear");
            this.btnSave.CustomText = CommUtilities.Lang.Get("Save");
            this.btnClose.CustomText = CommUtilities.Lang.Get("Close");

            this.btnClearImg.TooltipText = CommUtilities.Lang.Get("Clear");
            this.btnAddImg.TooltipText = CommUtilities.Lang.Get("Add") + @"...";


            // Runs after the texts are set because the labels' preferred heights depend on their
            // text.
            UpdateLayout();
        }


    }
}
