/*
 * The ID3 tag identifier dialog, opened from the Tools menu. For now it shows its title only; the
 * identify job fills it with the file list and the identification through MusicIdentifyProcessor
 * (part 001).
 */
using System.Windows.Forms;
using Zenvitor.AudioRecorder.Processors;
using Zenvitor.CommUtilities;

namespace Zenvitor.AudioRecorder.Forms
{
    public class ID3IdentifierForm : PopupFrameForm
    {
        public ID3IdentifierForm()
        {
            this.ClientSize = DpiProcessor.GetScaledSize(640, 420);
            this.StartPosition = FormStartPosition.CenterParent;
            this.Name = "ID3IdentifierForm";
            this.Text = Lang.Get("ID3TagsTagsIdentify");
        }
    }
}
