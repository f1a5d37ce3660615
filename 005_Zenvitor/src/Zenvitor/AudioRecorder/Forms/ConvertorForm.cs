/*
 * The audio converter dialog, opened from the Tools menu and from the video-to-MP3 dialog. For now
 * it shows its title only; the converter job fills it with the file list and the conversion through
 * part 007 (Converter).
 */
using System.Windows.Forms;
using Zenvitor.AudioRecorder.Processors;
using Zenvitor.CommUtilities;

namespace Zenvitor.AudioRecorder.Forms
{
    public class ConvertorForm : PopupFrameForm
    {
        public ConvertorForm()
        {
            this.ClientSize = DpiProcessor.GetScaledSize(640, 420);
            this.StartPosition = FormStartPosition.CenterParent;
            this.Name = "ConvertorForm";
            this.Text = Lang.Get("AudioConverter");
        }
    }
}
