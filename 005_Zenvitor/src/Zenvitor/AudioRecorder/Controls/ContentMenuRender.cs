/*
 * Draws the main window's and the editor's drop-down menus flat: white, a thin grey border and
 * separators, and the hovered item on the list's hover colour.
 */
using System.Drawing;
using System.Windows.Forms;
using Zenvitor.AudioRecorder.Resource;

namespace Zenvitor.AudioRecorder.Controls
{
    public class ContentMenuRender : ToolStripProfessionalRenderer
    {
        protected override void OnRenderToolStripBackground(ToolStripRenderEventArgs e)
        {
            e.Graphics.Clear(Color.White);
        }

        protected override void OnRenderImageMargin(ToolStripRenderEventArgs e)
        {
        }

        protected override void OnRenderToolStripBorder(ToolStripRenderEventArgs e)
        {
            using (Pen pen = new Pen(ResMgr.Table.ContentSeperatorDarkColor))
            {
                e.Graphics.DrawRectangle(pen, 0, 0, e.AffectedBounds.Width - 1, e.AffectedBounds.Height - 1);
            }
        }

        protected override void OnRenderMenuItemBackground(ToolStripItemRenderEventArgs e)
        {
            if (e.Item.Selected && e.Item.Enabled)
            {
                using (Brush brush = new SolidBrush(ResMgr.Table.MainListNormalHoverBackColor))
                {
                    e.Graphics.FillRectangle(brush, new Rectangle(Point.Empty, e.Item.Size));
                }
            }
        }

        protected override void OnRenderSeparator(ToolStripSeparatorRenderEventArgs e)
        {
            using (Pen pen = new Pen(ResMgr.Table.ContentSeperatorColor))
            {
                int y = e.Item.Height / 2;
                e.Graphics.DrawLine(pen, 4, y, e.Item.Width - 4, y);
            }
        }
    }
}
