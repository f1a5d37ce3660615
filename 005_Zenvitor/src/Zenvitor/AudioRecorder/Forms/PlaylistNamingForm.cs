/*
 * Asks for a playlist name. The caller sets NameText and Renaming before showing the dialog;
 * OnLoad copies NameText into the box and chooses the caption, and OnShown focuses the box with
 * the text selected so it can be typed over. OK is enabled only while the box holds text; it
 * copies the text back to NameText and closes with DialogResult.OK. Cancel closes without touching
 * NameText.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using Zenvitor.AudioRecorder.Controls;
using Zenvitor.AudioRecorder.Processors;

namespace Zenvitor.AudioRecorder.Forms
{
    public partial class PlaylistNamingForm : PopupFrameForm
    {
        public bool Renaming { get; set; }

        public string NameText { get; set; }

        public PlaylistNamingForm()
        {
            InitializeComponent();

            this.btnOK.ColorStyle = RoundButton2.ColorStyles.Blue;
            
            OnLanguageChanged();
        }

        protected override void OnLoad(EventArgs e)
        {
            base.OnLoad(e);

            // Done here rather than in the constructor because the caller sets the properties
            // after construction.
            this.txtName.Text = NameText;

            this.Text = Renaming ? CommUtilities.Lang.Get("Rename") : CommUtilities.Lang.Get("PlaylistCreatePlaylist");
        }

        protected override void OnShown(EventArgs e)
        {
            base.OnShown(e);

            this.txtName.Focus();
            this.txtName.SelectAll();
        }

        private void txtName_TextChanged(object sender, EventArgs e)
        {
            // Only an empty box disables OK; a name of spaces gets a message on OK.
            this.btnOK.Enabled = !string.IsNullOrEmpty(this.txtName.Text);
        }

        private void btnOK_Click(object sender, EventArgs e)
        {
            // A name of spaces would name the library's recorded playlist, so it is refused here.
            if (string.IsNullOrWhiteSpace(this.txtName.Text))
            {
                MessageBoxForm.Show(this, CommUtilities.Lang.Get("PlaylistNameEmpty"), this.Text, MessageBoxButtons.OK, MessageBoxIcon.Warning);
                return;
            }
            this.NameText = this.txtName.Text;
            // Setting DialogResult closes the modal dialog.
            this.DialogResult = DialogResult.OK;
        }

        private void btnCancel_Click(object sender, EventArgs e)
        {
            this.DialogResult = DialogResult.Cancel;
        }

        private void UpdateLayout()
        {
            this.SuspendLayout();

            // At a DPI scale of 1, the label spans 20 to 80 and hSpace is 20, so the box starts at
            // 90 and its width is 444 - 90 - 40 = 314.
            this.lblName.Size = DpiProcessor.GetScaledSize(60, 24);
            this.txtName.Top = lblName.Top + (lblName.Height - txtName.PreferredHeight) / 2;
            var hSpace = DpiProcessor.GetScaledValue(20, ScaleXY.X);
            this.txtName.Left = lblName.Right + hSpace / 2;
            this.txtName.Width = ClientSize.Width - txtName.Left - hSpace * 2;

            this.ResumeLayout();
        }

        private void OnLanguageChanged()
        {
            this.lblName.Text = CommUtilities.Lang.Get("PlaylistPlaylistName");
            this.btnOK.CustomText = CommUtilities.Lang.Get("OK");
            this.btnCancel.CustomText = CommUtilities.Lang.Get("Cancel");

            UpdateLayout();
        }

    }
}
