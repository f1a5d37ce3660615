/*
 * The CD ripper dialog, opened from the Tools menu. For now it shows its title only; the CD ripping
 * job fills it with the drive's tracks and the ripping through part 003 (CDRipper).
 */
using System.Windows.Forms;
using Zenvitor.AudioRecorder.Processors;
using Zenvitor.CommUtilities;

namespace Zenvitor.AudioRecorder.Forms
{
    public class CDRipperForm : PopupFrameForm
    {
        public CDRipperForm()
        {
            this.ClientSize = DpiProcessor.GetScaledSize(640, 420);
            this.StartPosition = FormStartPosition.CenterParent;
            this.Name = "CDRipperForm";
            this.Text = Lang.Get("CDRipper");
        }
    }
}
