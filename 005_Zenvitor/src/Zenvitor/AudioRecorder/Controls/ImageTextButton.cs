/*
 * A link-like button: a small image and a caption side by side, such as the buy button in the
 * main window's header. The caption turns to the link colour while hovered.
 */
using System.Drawing;
using System.Windows.Forms;
using Zenvitor.AudioRecorder.Resource;

namespace Zenvitor.AudioRecorder.Controls
{
    public class ImageTextButton : HoverControl
    {
        private const int ImageSpacing = 4;
        private Image normalImage;
        private Image hoverImage;
        private Image downImage;
        private string textStr;

        public ImageTextButton()
        {
            this.ImageSize = new Size(16, 16);
        }

        /// <summary>
        /// Space left of the image and right of the caption.
        /// </summary>
        public int HPadding { get; set; }

        public Size ImageSize { get; set; }

        public string TextStr
        {
            get { return textStr; }
            set { textStr = value; Invalidate(); }
        }

        public void SetImages(Image normal, Image hover, Image down)
        {
            this.normalImage = normal;
            this.hoverImage = hover;
            this.downImage = down;
            Invalidate();
        }

        /// <summary>
        /// Fits the width to image and caption: HPadding 4, a 16 pixel image and a 60 pixel caption
        /// give 4 + 16 + 4 + 60 + 4 = 88.
        /// </summary>
        public void UpdateWidth()
        {
            Width = HPadding * 2 + ImageSize.Width + ImageSpacing + MeasureText(TextStr);
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            Image image = IsDown ? downImage : IsHover ? hoverImage : normalImage;
            Rectangle imageRect = new Rectangle(HPadding, (Height - ImageSize.Height) / 2, ImageSize.Width, ImageSize.Height);
            DrawImage(e.Graphics, image ?? normalImage, imageRect);
            int left = imageRect.Right + ImageSpacing;
            Color fore = IsHover ? ResMgr.Table.LinkHoverColor : ForeColor;
            DrawText(e.Graphics, TextStr, new Rectangle(left, 0, Width - left, Height), fore, TextFormatFlags.Left);
        }
    }
}
