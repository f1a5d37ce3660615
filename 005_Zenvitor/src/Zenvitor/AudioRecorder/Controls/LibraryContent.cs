/*
 * The library page. For now it shows its title only; the library job fills it with the playlists
 * and their tracks (Track.LoadFromLibPlaylist) and plays them through PlayerProcessor.
 */
using System.Drawing;
using System.Windows.Forms;
using Zenvitor.AudioRecorder.Processors;
using Zenvitor.AudioRecorder.Resource;
using Zenvitor.CommUtilities;

namespace Zenvitor.AudioRecorder.Controls
{
    public class LibraryContent : BaseContent
    {
        private Label lblTitle;

        public LibraryContent()
        {
            this.lblTitle = new Label();
            this.lblTitle.AutoSize = true;
            this.lblTitle.Name = "lblTitle";
            this.lblTitle.Font = Fonts.Font14Bold;
            this.lblTitle.ForeColor = ResMgr.Table.ContentForeColor;
            this.lblTitle.Location = new Point(DpiProcessor.GetScaledValue(24, ScaleXY.X), DpiProcessor.GetScaledValue(16, ScaleXY.Y));
            this.Controls.Add(this.lblTitle);
            this.Name = "LibraryContent";
        }

        public override void OnInitialize()
        {
            base.OnInitialize();
            OnLanguageChanged();
            LanguageProcessor.LanguageChanged += OnLanguageChanged;
        }

        public override void OnFormClosing()
        {
            base.OnFormClosing();
            LanguageProcessor.LanguageChanged -= OnLanguageChanged;
        }

        private void OnLanguageChanged()
        {
            this.lblTitle.Text = Lang.Get("Library");
        }
    }
}
