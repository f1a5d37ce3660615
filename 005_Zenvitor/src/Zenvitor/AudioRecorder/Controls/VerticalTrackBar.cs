/*
 * A vertical slider from 0 (bottom) to 100 (top), such as the volume in the player's volume tip.
 * Pressing or dragging on it moves the knob to the mouse and raises ValueChanged.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using Zenvitor.AudioRecorder.Resource;

namespace Zenvitor.AudioRecorder.Controls
{
    public class VerticalTrackBar : HoverControl
    {
        private int value;

        public event EventHandler ValueChanged;

        public int Value
        {
            get
            {
                return value;
            }
            set
            {
                int clamped = Math.Max(0, Math.Min(100, value));
                if (this.value != clamped)
                {
                    this.value = clamped;
                    Invalidate();
                    if (ValueChanged != null)
                    {
                        ValueChanged(this, EventArgs.Empty);
                    }
                }
            }
        }

        /// <summary>
        /// The knob is a circle as wide as the control; its centre travels between half a knob
        /// from the bottom and half a knob from the top.
        /// </summary>
        private int KnobCenterY
        {
            get { return Height - Width / 2 - (Height - Width) * Value / 100; }
        }

        private void SetValueAt(int y)
        {
            int travel = Math.Max(1, Height - Width);
            Value = (Height - Width / 2 - y) * 100 / travel;
        }

        protected override void OnMouseDown(MouseEventArgs e)
        {
            base.OnMouseDown(e);
            if (e.Button == MouseButtons.Left)
            {
                SetValueAt(e.Y);
            }
        }

        protected override void OnMouseMove(MouseEventArgs e)
        {
            base.OnMouseMove(e);
            if (IsDown)
            {
                SetValueAt(e.Y);
            }
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            int track = Math.Max(2, Width / 3);
            int x = (Width - track) / 2;
            int knob = KnobCenterY;
            HoverControl.FillRound(e.Graphics, new Rectangle(x, 0, track, Height), track, ResMgr.Table.ProcessBarFuture);
            HoverControl.FillRound(e.Graphics, new Rectangle(x, knob, track, Height - knob), track, ResMgr.Table.ContentHighlightColor);
            using (Brush brush = new SolidBrush(ResMgr.Table.ContentHighlightColor))
            {
                e.Graphics.FillEllipse(brush, 0, knob - Width / 2, Width - 1, Width - 1);
            }
        }
    }
}
