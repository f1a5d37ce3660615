/*
 * A check box drawn in the theme colours: a small rounded box, ticked when checked, and a caption.
 * A click toggles it and raises IsCheckedChanged.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using Zenvitor.AudioRecorder.Resource;

namespace Zenvitor.AudioRecorder.Controls
{
    public class CustomCheckBox : HoverControl
    {
        private const int TextSpacing = 6;
        private string customText;
        private bool isChecked;
        private string tooltipText;

        public event EventHandler IsCheckedChanged;

        public CustomCheckBox()
        {
            this.Cursor = Cursors.Hand;
            this.ForeColor = ResMgr.Table.ContentForeColor;
        }

        /// <summary>
        /// When set, a new caption resizes the control at once.
        /// </summary>
        public bool AutoWidth { get; set; }

        public string CustomText
        {
            get
            {
                return customText;
            }
            set
            {
                customText = value;
                if (AutoWidth)
                {
                    UpdateWidth();
                }
                Invalidate();
            }
        }

        public bool IsChecked
        {
            get
            {
                return isChecked;
            }
            set
            {
                if (isChecked != value)
                {
                    isChecked = value;
                    Invalidate();
                    if (IsCheckedChanged != null)
                    {
                        IsCheckedChanged(this, EventArgs.Empty);
                    }
                }
            }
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
                SharedToolTip.SetToolTip(this, value);
            }
        }

        private int BoxSize
        {
            get { return Math.Min(Height, Font.Height); }
        }

        public void UpdateWidth()
        {
            Width = BoxSize + TextSpacing + MeasureText(CustomText);
        }

        protected override void OnClick(EventArgs e)
        {
            IsChecked = !IsChecked;
            base.OnClick(e);
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            int size = BoxSize;
            Rectangle box = new Rectangle(0, (Height - size) / 2, size, size);
            if (IsChecked)
            {
                FillRound(e.Graphics, box, 4, ResMgr.Table.ContentHighlightColor);
                using (Pen pen = new Pen(Color.White, 2))
                {
                    e.Graphics.DrawLines(pen, new Point[] {
                        new Point(box.X + size / 4, box.Y + size / 2),
                        new Point(box.X + size * 2 / 5, box.Y + size * 3 / 4),
                        new Point(box.X + size * 3 / 4, box.Y + size / 4) });
                }
            }
            else
            {
                FillRound(e.Graphics, box, 4, Color.White);
                DrawRound(e.Graphics, box, 4, IsHover ? ResMgr.Table.RoundTextBoxHoverBorderColor : ResMgr.Table.RoundTextBoxNormalBorderColor1);
            }
            Color fore = Enabled ? ForeColor : Color.FromArgb(140, ForeColor);
            int left = size + TextSpacing;
            DrawText(e.Graphics, CustomText, new Rectangle(left, 0, Width - left, Height), fore, TextFormatFlags.Left);
        }
    }
}
