/*
 * A pill-shaped button with an optional image before its caption, used in the page headers. Its
 * fill follows the state: checked, hovered or normal. A click inside the pill raises RegionClick.
 */
using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;
using Zenvitor.AudioRecorder.BaseForms;
using Zenvitor.AudioRecorder.Resource;

namespace Zenvitor.AudioRecorder.Controls
{
    public class RoundButton : HoverControl
    {
        private string customText;
        private Image image;
        private bool isChecked;

        /// <summary>
        /// Raised by a left click inside the rounded outline (not in its transparent corners).
        /// </summary>
        public event EventHandler RegionClick;

        public RoundButton()
        {
            this.NormalBackColor = ResMgr.Table.RoundButtonNormalBackColor;
            this.HoverBackColor = ResMgr.Table.RoundButtonHoverBackColor;
            this.CheckedBackColor = ResMgr.Table.RoundButtonCheckedBackColor;
            this.ForeColor = ResMgr.Table.RoundButtonForeColor;
            this.HPadding = 8;
            this.Cursor = Cursors.Hand;
        }

        public Color NormalBackColor { get; set; }

        public Color HoverBackColor { get; set; }

        public Color CheckedBackColor { get; set; }

        /// <summary>
        /// Space left and right of the image and caption; UpdateWidth uses it.
        /// </summary>
        public int HPadding { get; set; }

        /// <summary>
        /// When set, a new caption or image resizes the button at once.
        /// </summary>
        public bool AutoWidth { get; set; }

        /// <summary>
        /// When set, the hovered button is drawn as if checked.
        /// </summary>
        public bool HoverChecked { get; set; }

        public string CustomText
        {
            get { return customText; }
            set { customText = value; Changed(); }
        }

        public Image Image
        {
            get { return image; }
            set { image = value; Changed(); }
        }

        public bool IsChecked
        {
            get { return isChecked; }
            set { isChecked = value; Invalidate(); }
        }

        /// <summary>
        /// Fits the width to the image and caption: for example HPadding 12, a 16 pixel image and
        /// a 50 pixel caption give 12 + 16 + 4 + 50 + 12 = 94.
        /// </summary>
        public void UpdateWidth()
        {
            Width = HPadding * 2 + ContentWidth();
        }

        private int ContentWidth()
        {
            int imageWidth = Image != null ? Math.Min(Image.Width, Height) : 0;
            int textWidth = MeasureText(CustomText);
            return imageWidth + textWidth + (imageWidth > 0 && textWidth > 0 ? 4 : 0);
        }

        private void Changed()
        {
            if (AutoWidth)
            {
                UpdateWidth();
            }
            Invalidate();
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            Color back = IsChecked || (HoverChecked && IsHover) ? CheckedBackColor : IsHover ? HoverBackColor : NormalBackColor;
            FillRound(e.Graphics, ClientRectangle, Height, back);
            int left = Math.Max(0, (Width - ContentWidth()) / 2);
            if (Image != null)
            {
                int size = Math.Min(Image.Width, Height);
                DrawImage(e.Graphics, Image, new Rectangle(left, 0, size, Height));
                left += size + 4;
            }
            Color fore = Enabled ? ForeColor : Color.FromArgb(140, ForeColor);
            DrawText(e.Graphics, CustomText, new Rectangle(left, 0, Width - left, Height), fore, TextFormatFlags.Left);
        }

        protected override void OnMouseClick(MouseEventArgs e)
        {
            base.OnMouseClick(e);
            using (GraphicsPath path = GraphicsPathHelper.CreatePath(ClientRectangle, Height, RoundStyle.All, false))
            {
                if (e.Button == MouseButtons.Left && path.IsVisible(e.Location) && RegionClick != null)
                {
                    RegionClick(this, EventArgs.Empty);
                }
            }
        }
    }
}
