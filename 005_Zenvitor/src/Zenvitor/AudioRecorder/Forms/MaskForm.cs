/*
 * The first-run guide. The main window lays it over itself (Bounds) and gives the record button's
 * centre in its own client coordinates (ReferPoint). The mask darkens the window, rings the button,
 * points an arrow at it with a hint beside, and closes on a click or a key.
 */
using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;
using Zenvitor.AudioRecorder.Processors;
using Zenvitor.CommUtilities;

namespace Zenvitor.AudioRecorder.Forms
{
    public class MaskForm : Form
    {
        /// <summary>
        /// The point the guide shows, in this form's client coordinates.
        /// </summary>
        public Point ReferPoint { get; set; }

        public MaskForm()
        {
            this.FormBorderStyle = FormBorderStyle.None;
            this.StartPosition = FormStartPosition.Manual;
            this.ShowInTaskbar = false;
            this.BackColor = Color.Black;
            this.ForeColor = Color.White;
            this.Opacity = 0.7;
            this.DoubleBuffered = true;
            this.KeyPreview = true;
            this.Cursor = Cursors.Hand;
            this.Font = Fonts.Font16Bold;
            this.Name = "MaskForm";
        }

        /// <summary>
        /// A ring around ReferPoint, the hint up and to the right of it, and an arrow from the hint
        /// to the ring.
        /// </summary>
        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            int radius = DpiProcessor.GetScaledValue(75, ScaleXY.X);
            int gap = DpiProcessor.GetScaledValue(60, ScaleXY.X);
            e.Graphics.SmoothingMode = SmoothingMode.AntiAlias;
            using (Pen pen = new Pen(this.ForeColor, DpiProcessor.GetScaledValue(3, ScaleXY.X)))
            using (Brush brush = new SolidBrush(this.ForeColor))
            {
                e.Graphics.DrawEllipse(pen, ReferPoint.X - radius, ReferPoint.Y - radius, radius * 2, radius * 2);

                string hint = Lang.Get("NewerGuideTip");
                SizeF size = e.Graphics.MeasureString(hint, this.Font);
                PointF textPos = new PointF(
                    Math.Min(ReferPoint.X + radius + gap, ClientSize.Width - size.Width - gap / 2),
                    Math.Max(gap / 2, ReferPoint.Y - radius - gap - size.Height));
                e.Graphics.DrawString(hint, this.Font, brush, textPos);

                pen.CustomEndCap = new AdjustableArrowCap(4, 4);
                PointF from = new PointF(textPos.X, textPos.Y + size.Height);
                double angle = Math.Atan2(from.Y - ReferPoint.Y, from.X - ReferPoint.X);
                PointF to = new PointF(ReferPoint.X + (float)(Math.Cos(angle) * radius), ReferPoint.Y + (float)(Math.Sin(angle) * radius));
                e.Graphics.DrawLine(pen, from, to);
            }
        }

        protected override void OnClick(EventArgs e)
        {
            base.OnClick(e);
            Close();
        }

        protected override void OnKeyDown(KeyEventArgs e)
        {
            base.OnKeyDown(e);
            Close();
        }
    }
}
