/*
 * A panel that paints double-buffered, so the pages and the player bar do not flicker when they
 * are resized.
 */
using System.Windows.Forms;

namespace Zenvitor.AudioRecorder.Controls
{
    public class PanelEx : Panel
    {
        public PanelEx()
        {
            this.DoubleBuffered = true;
            SetStyle(ControlStyles.ResizeRedraw, true);
        }
    }
}
