/*
 * The list of video sites the downloader supports (Downloader.SupportedSites of the music
 * downloader). ValidateUrl tells whether an address belongs to one of them and selects it.
 */
using System.Windows.Forms;
using Zenvitor.MusicDownloader;

namespace Zenvitor.AudioRecorder.Controls
{
    public class VideoSiteComboBox : ComboBox
    {
        public void LoadSites()
        {
            Items.Clear();
            foreach (string site in Downloader.SupportedSites)
            {
                if (site.Trim().Length > 0)
                {
                    Items.Add(site.Trim());
                }
            }
            if (Items.Count > 0)
            {
                SelectedIndex = 0;
            }
        }

        /// <summary>
        /// True when url is on a supported site, which then becomes the selected item; for
        /// example "https://www.youtube.com/watch?v=x" selects youtube.com.
        /// </summary>
        public bool ValidateUrl(string url)
        {
            int index = Downloader.GetSiteIndex(url);
            if (index < 0)
            {
                return false;
            }
            SelectedItem = Downloader.SupportedSites[index].Trim();
            return true;
        }

        protected override void OnMeasureItem(MeasureItemEventArgs e)
        {
            base.OnMeasureItem(e);
            e.ItemHeight = Font.Height + 6;
        }

        protected override void OnDrawItem(DrawItemEventArgs e)
        {
            base.OnDrawItem(e);
            e.DrawBackground();
            if (e.Index >= 0)
            {
                TextRenderer.DrawText(e.Graphics, Items[e.Index].ToString(), Font, e.Bounds, e.ForeColor,
                    TextFormatFlags.Left | TextFormatFlags.VerticalCenter | TextFormatFlags.EndEllipsis);
            }
            e.DrawFocusRectangle();
        }
    }
}
