/*
 * The CD burner dialog, opened from the Tools menu. For now it shows its title only; the CD burning
 * job fills it.
 */
using System.Windows.Forms;
using Zenvitor.AudioRecorder.Processors;
using Zenvitor.CommUtilities;

namespace Zenvitor.AudioRecorder.Forms
{
    public class CDBurnerForm : PopupFrameForm
    {
        public CDBurnerForm()
        {
            this.ClientSize = DpiProcessor.GetScaledSize(640, 420);
            this.StartPosition = FormStartPosition.CenterParent;
            this.Name = "CDBurnerForm";
            this.Text = Lang.Get("CDBurner");
        }
    }
}
