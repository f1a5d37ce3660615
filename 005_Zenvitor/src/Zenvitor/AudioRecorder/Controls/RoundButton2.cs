/*
 * The dialogs' push button: a pill in one of four colours, filled (Solid) or outlined, with an
 * optional image before its caption. It works as a form's AcceptButton or CancelButton and, like
 * a Button, closes its dialog with its DialogResult.
 */
using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;
using Zenvitor.AudioRecorder.BaseForms;
using Zenvitor.AudioRecorder.Resource;

namespace Zenvitor.AudioRecorder.Controls
{
    public class RoundButton2 : HoverControl, IButtonControl
    {
        public enum ColorStyles
        {
            Blue,
            CobaltBlue,
            Green,
            Red
        }

        private const int ImageSpacing = 4;
        private string customText;
        private Image normalImage;
        private Image hoverImage;
        private ColorStyles colorStyle;
        private bool solid;

        /// <summary>
        /// Raised by a left click inside the rounded outline.
        /// </summary>
        public event EventHandler RegionClick;

        public RoundButton2()
        {
            this.Cursor = Cursors.Hand;
            this.MinWidth = 0;
        }

        public ColorStyles ColorStyle
        {
            get { return colorStyle; }
            set { colorStyle = value; Invalidate(); }
        }

        /// <summary>
        /// Filled with the colour and white caption when set; white with a coloured outline and
        /// caption otherwise.
        /// </summary>
        public bool Solid
        {
            get { return solid; }
            set { solid = value; Invalidate(); }
        }

        /// <summary>
        /// When set, a new caption or image resizes the button at once.
        /// </summary>
        public bool AutoWidth { get; set; }

        /// <summary>
        /// UpdateWidth never makes the button narrower than this.
        /// </summary>
        public int MinWidth { get; set; }

        /// <summary>
        /// When set, the pressed look ends before Click runs, so a long click handler does not
        /// leave the button drawn pressed.
        /// </summary>
        public bool PreEndDownState { get; set; }

        public DialogResult DialogResult { get; set; }

        public string CustomText
        {
            get { return customText; }
            set { customText = value; Changed(); }
        }

        public Image NormalImage
        {
            get { return normalImage; }
            set { normalImage = value; Changed(); }
        }

        public Image HoverImage
        {
            get { return hoverImage; }
            set { hoverImage = value; Invalidate(); }
        }

        public void SetImage(Image normal, Image hover)
        {
            this.hoverImage = hover;
            NormalImage = normal;
        }

        /// <summary>
        /// Fits the width to the image and caption with half the height as padding on each side,
        /// at least MinWidth. For example, height 30, no image and a 60 pixel caption give 90.
        /// </summary>
        public void UpdateWidth()
        {
            Width = Math.Max(MinWidth, Height + ContentWidth());
        }

        private int ContentWidth()
        {
            int imageWidth = NormalImage != null ? Math.Min(NormalImage.Width, Height) : 0;
            int textWidth = MeasureText(CustomText);
            return imageWidth + textWidth + (imageWidth > 0 && textWidth > 0 ? ImageSpacing : 0);
        }

        private void Changed()
        {
            if (AutoWidth)
            {
                UpdateWidth();
            }
            Invalidate();
        }

        private Color StyleColor
        {
            get
            {
                switch (ColorStyle)
                {
                    case ColorStyles.CobaltBlue:
                        return Color.FromArgb(57, 155, 212);
                    case ColorStyles.Green:
                        return Color.FromArgb(106, 186, 82);
                    case ColorStyles.Red:
                        return ResMgr.Table.HoverRedColor;
                    default:
                        return ResMgr.Table.RoundButtonNormalBackColor;
                }
            }
        }

        /// <summary>
        /// Hover darkens the colour by a tenth and pressing by a fifth; a disabled button is grey.
        /// </summary>
        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            Color color = StyleColor;
            if (!Enabled)
            {
                color = ResMgr.Table.RoundTextBoxNormalBorderColor1;
            }
            else if (IsDown || IsHover)
            {
                int percent = IsDown ? 80 : 90;
                color = Color.FromArgb(color.R * percent / 100, color.G * percent / 100, color.B * percent / 100);
            }
            Rectangle rect = ClientRectangle;
            if (Solid)
            {
                FillRound(e.Graphics, rect, Height, color);
            }
            else
            {
                FillRound(e.Graphics, rect, Height, Color.White);
                DrawRound(e.Graphics, rect, Height, color);
            }
            Color fore = Solid ? Color.White : color;
            int left = Math.Max(0, (Width - ContentWidth()) / 2);
            Image image = IsHover && HoverImage != null ? HoverImage : NormalImage;
            if (image != null)
            {
                int size = Math.Min(image.Width, Height);
                DrawImage(e.Graphics, image, new Rectangle(left, 0, size, Height));
                left += size + ImageSpacing;
            }
            DrawText(e.Graphics, CustomText, new Rectangle(left, 0, Width - left, Height), fore, TextFormatFlags.Left);
        }

        protected override void OnClick(EventArgs e)
        {
            if (PreEndDownState)
            {
                IsDown = false;
                Update();
            }
            Form form = FindForm();
            if (form != null && DialogResult != DialogResult.None)
            {
                form.DialogResult = DialogResult;
            }
            base.OnClick(e);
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

        #region IButtonControl
        public void NotifyDefault(bool value)
        {
        }

        /// <summary>
        /// What Enter (AcceptButton) or Esc (CancelButton) does: the same as a click inside the
        /// button.
        /// </summary>
        public void PerformClick()
        {
            if (Enabled)
            {
                OnClick(EventArgs.Empty);
                if (RegionClick != null)
                {
                    RegionClick(this, EventArgs.Empty);
                }
            }
        }
        #endregion
    }
}
