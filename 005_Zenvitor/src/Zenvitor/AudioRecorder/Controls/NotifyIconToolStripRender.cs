/*
 * Draws the tray icon's menu like the other menus; its plain items also take the highlight colour
 * for the hovered caption.
 */
using System.Windows.Forms;
using Zenvitor.AudioRecorder.Resource;

namespace Zenvitor.AudioRecorder.Controls
{
    public class NotifyIconToolStripRender : ContentMenuRender
    {
        protected override void OnRenderItemText(ToolStripItemTextRenderEventArgs e)
        {
            e.TextColor = e.Item.Selected && e.Item.Enabled ? ResMgr.Table.ContentHighlightColor : ResMgr.Table.ContentForeColor;
            base.OnRenderItemText(e);
        }
    }
}
