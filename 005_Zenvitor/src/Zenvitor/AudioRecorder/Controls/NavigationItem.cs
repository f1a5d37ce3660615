/*
 * One item of the main window's left navigation: an image above a caption. The checked item and
 * the hovered one are drawn in the highlight colours with their hover image.
 */
using System.Drawing;
using System.Windows.Forms;
using Zenvitor.AudioRecorder.Processors;
using Zenvitor.AudioRecorder.Resource;

namespace Zenvitor.AudioRecorder.Controls
{
    /// <summary>
    /// Every appearance setter calls Invalidate, so a change shows on the next paint. A checked
    /// item and a hovered item are painted the same way.
    /// </summary>
    public class NavigationItem : HoverControl
    {
        private string customText;
        private Image normalImage;
        private Image hoverImage;
        private bool isChecked;

        public NavigationItem()
        {
            this.Cursor = Cursors.Hand;
        }

        public string CustomText
        {
            get { return customText; }
            set { customText = value; Invalidate(); }
        }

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

        public bool IsChecked
        {
            get { return isChecked; }
            set { isChecked = value; Invalidate(); }
        }

        /// <summary>
        /// Sets both images with a single Invalidate instead of one per property setter.
        /// </summary>
        public void SetImages(Image normal, Image hover)
        {
            this.normalImage = normal;
            this.hoverImage = hover;
            Invalidate();
        }

        /// <summary>
        /// The image and the caption below it form one block centred in the item.
        /// </summary>
        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            // Checked and hovered are merged into one state here, so hovering over the checked
            // item changes nothing.
            bool active = IsChecked || IsHover;
            Color back = active ? ResMgr.Table.NavigationItemHoverBackColor : ResMgr.Table.NavigationItemNormalBackColor;
            Color fore = active ? ResMgr.Table.NavigationItemHoverForeColor : ResMgr.Table.NavigationItemNormalForeColor;
            // A background colour with alpha 0 skips the fill entirely.
            if (back.A > 0)
            {
                using (Brush brush = new SolidBrush(back))
                {
                    e.Graphics.FillRectangle(brush, ClientRectangle);
                }
            }
            // If no hover image is set, an active item falls back to NormalImage.
            Image image = active && HoverImage != null ? HoverImage : NormalImage;
            // The image gets at most half the item's height. With no image, its height is 0, so
            // only the gap and the caption are centred.
            int imageHeight = image != null ? System.Math.Min(image.Height, Height / 2) : 0;
            int gap = DpiProcessor.GetScaledValue(8, ScaleXY.Y);
            int textHeight = Font.Height;
            // The image, gap and caption are centred as one block. For example, with Height 80, a
            // 32-pixel image, a gap of 8 and a font height of 16, top = (80 - 32 - 8 - 16) / 2 =
            // 12. The image spans 12 to 44, and the caption starts at 52.
            int top = (Height - imageHeight - gap - textHeight) / 2;
            DrawImage(e.Graphics, image, new Rectangle(0, top, Width, imageHeight));
            DrawText(e.Graphics, CustomText, new Rectangle(0, top + imageHeight + gap, Width, textHeight), fore, TextFormatFlags.HorizontalCenter);
        }
    }
}
