namespace Zenvitor.AudioRecorder.Forms
{
    partial class ID3EditForm
    {
        private System.ComponentModel.IContainer components = null;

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
            this.btnLoadFile = new Zenvitor.AudioRecorder.Controls.RoundButton2();
            this.btnClear = new Zenvitor.AudioRecorder.Controls.RoundButton2();
            this.btnSave = new Zenvitor.AudioRecorder.Controls.RoundButton2();
            this.btnClose = new Zenvitor.AudioRecorder.Controls.RoundButton2();
            this.pnlEdit = new System.Windows.Forms.Panel();
            this.picImg = new System.Windows.Forms.PictureBox();
            this.lblArtwork = new System.Windows.Forms.Label();
            this.btnAddImg = new Zenvitor.AudioRecorder.Controls.ImageButton();
            this.cboGenre = new Zenvitor.AudioRecorder.Controls.RoundDropDown();
            this.txtYear = new Zenvitor.AudioRecorder.Controls.RoundTextBox();
            this.btnClearImg = new Zenvitor.AudioRecorder.Controls.ImageButton();
            this.txtAlbum = new Zenvitor.AudioRecorder.Controls.RoundTextBox();
            this.txtArtist = new Zenvitor.AudioRecorder.Controls.RoundTextBox();
            this.txtTitle = new Zenvitor.AudioRecorder.Controls.RoundTextBox();
            this.lblGenre = new System.Windows.Forms.Label();
            this.lblYear = new System.Windows.Forms.Label();
            this.lblAlbum = new System.Windows.Forms.Label();
            this.lblArtist = new System.Windows.Forms.Label();
            this.lblTitle = new System.Windows.Forms.Label();
            this.pnlEdit.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.picImg)).BeginInit();
            this.SuspendLayout();
            // 
            // btnLoadFile
            // 
            this.btnLoadFile.AutoWidth = false;
            this.btnLoadFile.CustomText = "Load file";
            this.btnLoadFile.Font = new System.Drawing.Font("Microsoft YaHei UI", 9F);
            this.btnLoadFile.HoverImage = null;
            this.btnLoadFile.Location = new System.Drawing.Point(16, 291);
            this.btnLoadFile.Name = "btnLoadFile";
            this.btnLoadFile.NormalImage = null;
            this.btnLoadFile.Size = new System.Drawing.Size(102, 24);
            this.btnLoadFile.TabIndex = 0;
            this.btnLoadFile.Click += new System.EventHandler(this.btnLoadFile_Click);
            // 
            // btnClear
            // 
            this.btnClear.AutoWidth = false;
            this.btnClear.ColorStyle = Zenvitor.AudioRecorder.Controls.RoundButton2.ColorStyles.Red;
            this.btnClear.CustomText = "Clear";
            this.btnClear.Font = new System.Drawing.Font("Microsoft YaHei UI", 9F);
            this.btnClear.HoverImage = null;
            this.btnClear.Location = new System.Drawing.Point(203, 291);
            this.btnClear.Name = "btnClear";
            this.btnClear.NormalImage = null;
            this.btnClear.Size = new System.Drawing.Size(100, 24);
            this.btnClear.TabIndex = 1;
            this.btnClear.Click += new System.EventHandler(this.btnClear_Click);
            // 
            // btnSave
            // 
            this.btnSave.AutoWidth = false;
            this.btnSave.ColorStyle = Zenvitor.AudioRecorder.Controls.RoundButton2.ColorStyles.Blue;
            this.btnSave.CustomText = "Save";
            this.btnSave.Font = new System.Drawing.Font("Microsoft YaHei UI", 9F);
            this.btnSave.HoverImage = null;
            this.btnSave.Location = new System.Drawing.Point(323, 291);
            this.btnSave.Name = "btnSave";
            this.btnSave.NormalImage = null;
            this.btnSave.Size = new System.Drawing.Size(100, 24);
            this.btnSave.TabIndex = 2;
            this.btnSave.Click += new System.EventHandler(this.btnSave_Click);
            // 
            // btnClose
            // 
            this.btnClose.AutoWidth = false;
            this.btnClose.CustomText = "Close";
            this.btnClose.Font = new System.Drawing.Font("Microsoft YaHei UI", 9F);
            this.btnClose.HoverImage = null;
            this.btnClose.Location = new System.Drawing.Point(443, 291);
            this.btnClose.Name = "btnClose";
            this.btnClose.NormalImage = null;
            this.btnClose.Size = new System.Drawing.Size(100, 24);
            this.btnClose.TabIndex = 3;
            this.btnClose.Click += new System.EventHandler(this.btnClose_Click);
            // 
            // pnlEdit
            // 
            this.pnlEdit.Controls.Add(this.picImg);
            this.pnlEdit.Controls.Add(this.lblArtwork);
            this.pnlEdit.Controls.Add(this.btnAddImg);
            this.pnlEdit.Controls.Add(this.cboGenre);
            this.pnlEdit.Controls.Add(this.txtYear);
            this.pnlEdit.Controls.Add(this.btnClearImg);
            this.pnlEdit.Controls.Add(this.txtAlbum);
            this.pnlEdit.Controls.Add(this.txtArtist);
            this.pnlEdit.Controls.Add(this.txtTitle);
            this.pnlEdit.Controls.Add(this.lblGenre);
            this.pnlEdit.Controls.Add(this.lblYear);
            this.pnlEdit.Controls.Add(this.lblAlbum);
            this.pnlEdit.Controls.Add(this.lblArtist);
            this.pnlEdit.Controls.Add(this.lblTitle);
            this.pnlEdit.Location = new System.Drawing.Point(16, 48);
            this.pnlEdit.Name = "pnlEdit";
            this.pnlEdit.Size = new System.Drawing.Size(528, 220);
            this.pnlEdit.TabIndex = 4;
            // 
            // picImg
            // 
            this.picImg.BackColor = System.Drawing.Color.FromArgb(241, 241, 241);
            this.picImg.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.picImg.Location = new System.Drawing.Point(314, 42);
            this.picImg.Name = "picImg";
            this.picImg.Size = new System.Drawing.Size(194, 128);
            this.picImg.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom;
            this.picImg.TabIndex = 5;
            this.picImg.TabStop = false;
            // 
            // lblArtwork
            // 
            this.lblArtwork.AutoSize = true;
            this.lblArtwork.Location = new System.Drawing.Point(311, 12);
            this.lblArtwork.Name = "lblArtwork";
            this.lblArtwork.Size = new System.Drawing.Size(54, 17);
            this.lblArtwork.TabIndex = 17;
            this.lblArtwork.Text = "Artwork";
            // 
            // btnAddImg
            // 
            this.btnAddImg.Font = new System.Drawing.Font("Microsoft YaHei UI", 9F);
            this.btnAddImg.HoverImage = null;
            this.btnAddImg.Location = new System.Drawing.Point(352, 181);
            this.btnAddImg.Name = "btnAddImg";
            this.btnAddImg.NormalImage = null;
            this.btnAddImg.Size = new System.Drawing.Size(24, 24);
            this.btnAddImg.TabIndex = 16;
            this.btnAddImg.Click += new System.EventHandler(this.btnAddImg_Click);
            // 
            // cboGenre
            // 
            this.cboGenre.BackColor = System.Drawing.Color.Transparent;
            this.cboGenre.Font = new System.Drawing.Font("Microsoft YaHei UI", 9F);
            this.cboGenre.Location = new System.Drawing.Point(83, 180);
            this.cboGenre.Name = "cboGenre";
            this.cboGenre.ReadOnly = false;
            this.cboGenre.Size = new System.Drawing.Size(204, 24);
            this.cboGenre.TabIndex = 14;
            // 
            // txtYear
            // 
            this.txtYear.BackColor = System.Drawing.Color.Transparent;
            this.txtYear.Font = new System.Drawing.Font("Microsoft YaHei UI", 9F);
            this.txtYear.Location = new System.Drawing.Point(83, 137);
            this.txtYear.Name = "txtYear";
            this.txtYear.ReadOnly = false;
            this.txtYear.Size = new System.Drawing.Size(204, 24);
            this.txtYear.TabIndex = 13;
            // 
            // btnClearImg
            // 
            this.btnClearImg.Font = new System.Drawing.Font("Microsoft YaHei UI", 9F);
            this.btnClearImg.HoverImage = null;
            this.btnClearImg.Location = new System.Drawing.Point(314, 181);
            this.btnClearImg.Name = "btnClearImg";
            this.btnClearImg.NormalImage = null;
            this.btnClearImg.Size = new System.Drawing.Size(24, 24);
            this.btnClearImg.TabIndex = 15;
            this.btnClearImg.Click += new System.EventHandler(this.btnClearImg_Click);
            // 
            // txtAlbum
            // 
            this.txtAlbum.BackColor = System.Drawing.Color.Transparent;
            this.txtAlbum.Font = new System.Drawing.Font("Microsoft YaHei UI", 9F);
            this.txtAlbum.Location = new System.Drawing.Point(83, 94);
            this.txtAlbum.Name = "txtAlbum";
            this.txtAlbum.ReadOnly = false;
            this.txtAlbum.Size = new System.Drawing.Size(204, 24);
            this.txtAlbum.TabIndex = 12;
            // 
            // txtArtist
            // 
            this.txtArtist.BackColor = System.Drawing.Color.Transparent;
            this.txtArtist.Font = new System.Drawing.Font("Microsoft YaHei UI", 9F);
            this.txtArtist.Location = new System.Drawing.Point(83, 51);
            this.txtArtist.Name = "txtArtist";
            this.txtArtist.ReadOnly = false;
            this.txtArtist.Size = new System.Drawing.Size(204, 24);
            this.txtArtist.TabIndex = 11;
            // 
            // txtTitle
            // 
            this.txtTitle.BackColor = System.Drawing.Color.Transparent;
            this.txtTitle.Font = new System.Drawing.Font("Microsoft YaHei UI", 9F);
            this.txtTitle.Location = new System.Drawing.Point(83, 8);
            this.txtTitle.Name = "txtTitle";
            this.txtTitle.ReadOnly = false;
            this.txtTitle.Size = new System.Drawing.Size(204, 24);
            this.txtTitle.TabIndex = 10;
            // 
            // lblGenre
            // 
            this.lblGenre.AutoSize = true;
            this.lblGenre.Location = new System.Drawing.Point(16, 180);
            this.lblGenre.Name = "lblGenre";
            this.lblGenre.Size = new System.Drawing.Size(43, 17);
            this.lblGenre.TabIndex = 9;
            this.lblGenre.Text = "Genre";
            // 
            // lblYear
            // 
            this.lblYear.AutoSize = true;
            this.lblYear.Location = new System.Drawing.Point(16, 138);
            this.lblYear.Name = "lblYear";
            this.lblYear.Size = new System.Drawing.Size(34, 17);
            this.lblYear.TabIndex = 8;
            this.lblYear.Text = "Year";
            // 
            // lblAlbum
            // 
            this.lblAlbum.AutoSize = true;
            this.lblAlbum.Location = new System.Drawing.Point(16, 96);
            this.lblAlbum.Name = "lblAlbum";
            this.lblAlbum.Size = new System.Drawing.Size(45, 17);
            this.lblAlbum.TabIndex = 7;
            this.lblAlbum.Text = "Album";
            // 
            // lblArtist
            // 
            this.lblArtist.AutoSize = true;
            this.lblArtist.Location = new System.Drawing.Point(16, 54);
            this.lblArtist.Name = "lblArtist";
            this.lblArtist.Size = new System.Drawing.Size(38, 17);
            this.lblArtist.TabIndex = 6;
            this.lblArtist.Text = "Artist";
            // 
            // lblTitle
            // 
            this.lblTitle.AutoSize = true;
            this.lblTitle.Location = new System.Drawing.Point(16, 12);
            this.lblTitle.Name = "lblTitle";
            this.lblTitle.Size = new System.Drawing.Size(32, 17);
            this.lblTitle.TabIndex = 5;
            this.lblTitle.Text = "Title";
            // 
            // ID3EditForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            this.ClientSize = new System.Drawing.Size(560, 337);
            this.Controls.Add(this.pnlEdit);
            this.Controls.Add(this.btnClose);
            this.Controls.Add(this.btnSave);
            this.Controls.Add(this.btnClear);
            this.Controls.Add(this.btnLoadFile);
            this.Name = "ID3EditForm";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "ID3 edit";
            this.pnlEdit.ResumeLayout(false);
            this.pnlEdit.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.picImg)).EndInit();
            this.ResumeLayout(false);
        }

        private Zenvitor.AudioRecorder.Controls.RoundButton2 btnLoadFile;
        private Zenvitor.AudioRecorder.Controls.RoundButton2 btnClear;
        private Zenvitor.AudioRecorder.Controls.RoundButton2 btnSave;
        private Zenvitor.AudioRecorder.Controls.RoundButton2 btnClose;
        private System.Windows.Forms.Panel pnlEdit;
        private Zenvitor.AudioRecorder.Controls.ImageButton btnAddImg;
        private Zenvitor.AudioRecorder.Controls.ImageButton btnClearImg;
        private Zenvitor.AudioRecorder.Controls.RoundDropDown cboGenre;
        private Zenvitor.AudioRecorder.Controls.RoundTextBox txtYear;
        private Zenvitor.AudioRecorder.Controls.RoundTextBox txtAlbum;
        private Zenvitor.AudioRecorder.Controls.RoundTextBox txtArtist;
        private Zenvitor.AudioRecorder.Controls.RoundTextBox txtTitle;
        private System.Windows.Forms.Label lblGenre;
        private System.Windows.Forms.Label lblYear;
        private System.Windows.Forms.Label lblAlbum;
        private System.Windows.Forms.Label lblArtist;
        private System.Windows.Forms.Label lblTitle;
        private System.Windows.Forms.PictureBox picImg;
        private System.Windows.Forms.Label lblArtwork;
    }
}
