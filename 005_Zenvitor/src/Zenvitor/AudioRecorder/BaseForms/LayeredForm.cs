/*
 * A borderless, inactive form that shows one bitmap with see-through parts, such as the frame
 * drawn around a menu. The bitmap becomes the background and its visible pixels the window
 * region, which works the same on every platform.
 */
using System.Drawing;
using System.Windows.Forms;

namespace Zenvitor.AudioRecorder.BaseForms
{
    public class LayeredForm : Form
    {
        public LayeredForm()
        {
            this.FormBorderStyle = FormBorderStyle.None;
            this.ShowInTaskbar = false;
            this.BackgroundImageLayout = ImageLayout.None;
        }

        protected override bool ShowWithoutActivation
        {
            get { return true; }
        }

        /// <summary>
        /// Shows a copy of bitmap (the caller may dispose it). Pixels with alpha 0 are cut out of
        /// the window, one run of visible pixels per row at a time.
        /// </summary>
        protected void UpdateLayeredWindow(Bitmap bitmap)
        {
            Bitmap copy = new Bitmap(bitmap);
            Region region = new Region(Rectangle.Empty);
            for (int y = 0; y < copy.Height; y++)
            {
                int start = -1;
                for (int x = 0; x <= copy.Width; x++)
                {
                    bool visible = x < copy.Width && copy.GetPixel(x, y).A > 0;
                    if (visible && start < 0)
                    {
                        start = x;
                    }
                    else if (!visible && start >= 0)
                    {
                        region.Union(new Rectangle(start, y, x - start, 1));
                        start = -1;
                    }
                }
            }
            Image old = BackgroundImage;
            Size = copy.Size;
            BackgroundImage = copy;
            Region = region;
            if (old != null)
            {
                old.Dispose();
            }
        }
    }
}
