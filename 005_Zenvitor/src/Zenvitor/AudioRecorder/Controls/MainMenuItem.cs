/*
 * One item of a MenuBaseForm menu: image, caption and, when checked, a tick at the right. A click
 * hides the menu that owns the item before the item's Click handlers run.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using Zenvitor.AudioRecorder.Forms;
using Zenvitor.AudioRecorder.Resource;

namespace Zenvitor.AudioRecorder.Controls
{
    public class MainMenuItem : HoverControl
    {
        /// <summary>
        /// This gap in pixels is used four times across the width: before the image, between the
        /// image and the caption, between the caption and the tick, and after the tick. It is not
        /// scaled for DPI here.
        /// </summary>
        private const int ItemMargin = 12;
        private string customText;
        private Image normalImage;
        private Image hoverImage;
        private bool isChecked;

        /// <summary>
        /// ImageSize starts at 18 by 18 pixels. The same size is used for the image slot at the
        /// left and for the tick slot at the right, so changing it widens both slots.
        /// </summary>
        public MainMenuItem()
        {
            this.ImageSize = new Size(18, 18);
            this.ForeColor = ResMgr.Table.ContentForeColor;
            this.Cursor = Cursors.Hand;
        }

        /// <summary>
        /// The menu the item belongs to; set when the menu registers the item.
        /// </summary>
        public MenuBaseForm OwnerMenu { get; set; }

        /// <summary>
        /// A menu that a click on this item opens beside it, if any.
        /// </summary>
        public MenuBaseForm ChildMenu { get; set; }

        /// <summary>
        /// Unlike the other appearance properties, setting ImageSize does not call Invalidate. The
        /// new size only shows on the next repaint.
        /// </summary>
        public Size ImageSize { get; set; }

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
        /// Sets both fields directly, so there is one Invalidate instead of the two the property
        /// setters would cause.
        /// </summary>
        public void SetImages(Image normal, Image hover)
        {
            this.normalImage = normal;
            this.hoverImage = hover;
            Invalidate();
        }

        /// <summary>
        /// The width the item needs: margin, image, margin, caption, margin, tick, margin.
        /// </summary>
        public int MeasureWidth()
        {
            // For example, with an 18-pixel image and a caption measuring 100 pixels: 12*4 + 18 +
            // 100 + 18 = 184. The tick slot is counted even when the item is unchecked, so checked
            // and unchecked items need the same width.
            return ItemMargin * 4 + ImageSize.Width + MeasureText(CustomText) + ImageSize.Width;
        }

        protected override void OnClick(EventArgs e)
        {
            // An item with a child menu only opens that menu. It returns before the owner menu is
            // hidden and before base.OnClick, so its Click handlers never run.
            if (ChildMenu != null)
            {
                // The point (Width, 0) is the item's top-right corner, so the child menu opens
                // beside the item's right edge.
                ChildMenu.ShowAt(PointToScreen(new Point(Width, 0)));
                return;
            }
            if (OwnerMenu != null)
            {
                // The owner menu is hidden before base.OnClick raises Click, so the handlers run
                // with the menu already gone.
                OwnerMenu.HideMe();
            }
            base.OnClick(e);
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            // Hover styling applies only to enabled items. A disabled item under the mouse is
            // drawn as disabled.
            bool hover = IsHover && Enabled;
            if (hover)
            {
                using (Brush brush = new SolidBrush(ResMgr.Table.MainListNormalHoverBackColor))
                {
                    e.Graphics.FillRectangle(brush, ClientRectangle);
                }
            }
            // A disabled item uses ForeColor at alpha 120 of 255. A hovered item uses the
            // highlight colour. Any other item uses ForeColor.
            Color fore = !Enabled ? Color.FromArgb(120, ForeColor) : hover ? ResMgr.Table.ContentHighlightColor : ForeColor;
            // The image is centred vertically. For example, with Height 40 and an 18-pixel image,
            // y = (40 - 18) / 2 = 11.
            Rectangle imageRect = new Rectangle(ItemMargin, (Height - ImageSize.Height) / 2, ImageSize.Width, ImageSize.Height);
            DrawImage(e.Graphics, hover && HoverImage != null ? HoverImage : NormalImage, imageRect);
            int left = imageRect.Right + ItemMargin;
            Rectangle tickRect = new Rectangle(Width - ItemMargin - ImageSize.Width, imageRect.Y, ImageSize.Width, ImageSize.Height);
            // The caption gets the space between the image and the tick. With Width 184:
            // imageRect.Right = 30 and left = 42. tickRect.Left = 184 - 12 - 18 = 154, so the
            // caption width is 154 - 12 - 42 = 100, the same as the caption width used by
            // MeasureWidth.
            DrawText(e.Graphics, CustomText, new Rectangle(left, 0, tickRect.Left - ItemMargin - left, Height), fore, TextFormatFlags.Left);
            if (IsChecked)
            {
                using (Pen pen = new Pen(ResMgr.Table.ContentHighlightColor, 2))
                {
                    // The three points form a tick in screen coordinates, where y grows downward:
                    // 1/5 across at half height, 2/5 across at 3/4 height, and 4/5 across at 1/4
                    // height. With an 18-pixel slot and integer division, the offsets are (3,9),
                    // (7,13) and (14,4).
                    e.Graphics.DrawLines(pen, new Point[] {
                        new Point(tickRect.X + tickRect.Width / 5, tickRect.Y + tickRect.Height / 2),
                        new Point(tickRect.X + tickRect.Width * 2 / 5, tickRect.Y + tickRect.Height * 3 / 4),
                        new Point(tickRect.X + tickRect.Width * 4 / 5, tickRect.Y + tickRect.Height / 4) });
                }
            }
        }
    }
}
