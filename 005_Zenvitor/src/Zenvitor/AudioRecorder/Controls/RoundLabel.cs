/*
 * A label on a rounded background of its BackColor, such as the durations under the editor's
 * wave. The corners show the parent's colour.
 */
using System.Drawing;
using System.Windows.Forms;

namespace Zenvitor.AudioRecorder.Controls
{
    public class RoundLabel : Label
    {
        public RoundLabel()
        {
            SetStyle(ControlStyles.OptimizedDoubleBuffer | ControlStyles.ResizeRedraw, true);
        }

        protected override void OnPaintBackground(PaintEventArgs e)
        {
            e.Graphics.Clear(HoverControl.ParentBackColor(this));
            HoverControl.FillRound(e.Graphics, ClientRectangle, Height, BackColor);
        }
    }
}
