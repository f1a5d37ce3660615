/*
 * A button drawn as one image per state: normal, hovered, pressed and disabled. A state without
 * its own image shows the normal one.
 */
using System.Drawing;
using System.Windows.Forms;

namespace Zenvitor.AudioRecorder.Controls
{
    /// <summary>
    /// Which image shows depends on Enabled and on the IsDown and IsHover flags that HoverControl
    /// keeps; each image setter calls Invalidate, so a swapped image shows on the next paint.
    /// </summary>
    public class ImageButton : HoverControl
    {
        private Image normalImage;
        private Image hoverImage;
        private Image downImage;
        private Image disabledImage;
        private string tooltipText;

        public Image NormalImage
        {
            get { return normalImage; }
            set { normalImage = value; Invalidate(); }
        }

        public Image HoverImage
        {
            get { return hoverImage; }
            set { hoverImage = value; Invalidate(); }
        }

        public Image DownImage
        {
            get { return downImage; }
            set { downImage = value; Invalidate(); }
        }

        public Image DisabledImage
        {
            get { return disabledImage; }
            set { disabledImage = value; Invalidate(); }
        }

        public string TooltipText
        {
            get
            {
                return tooltipText;
            }
            set
            {
                tooltipText = value;
                // The text goes to the shared tooltip for this control, and the field keeps a copy
                // so the getter can return it.
                SharedToolTip.SetToolTip(this, value);
            }
        }

        /// <summary>
        /// This overload passes the current disabled image through, so a disabled look set earlier
        /// is kept when only the other three images change.
        /// </summary>
        public void SetImages(Image normal, Image hover, Image down)
        {
            SetImages(normal, hover, down, this.disabledImage);
        }

        public void SetImages(Image normal, Image hover, Image down, Image disabled)
        {
            this.normalImage = normal;
            this.hoverImage = hover;
            this.downImage = down;
            this.disabledImage = disabled;
            Invalidate();
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            // Disabled comes before pressed, and pressed before hovered: an enabled button that is
            // both pressed and hovered shows DownImage.
            Image image = !Enabled ? DisabledImage : IsDown ? DownImage : IsHover ? HoverImage : NormalImage;
            // A state with no image of its own falls back to NormalImage.
            DrawImage(e.Graphics, image ?? NormalImage, ClientRectangle);
            // A non-empty Text is drawn over the image, centred horizontally across the whole
            // client area.
            if (!string.IsNullOrEmpty(Text))
            {
                DrawText(e.Graphics, Text, ClientRectangle, ForeColor, TextFormatFlags.HorizontalCenter);
            }
        }
    }
}
