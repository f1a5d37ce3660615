/*
 * The audio/text page the main window creates for its AudioText tab. It hosts the text-to-audio
 * panel (TextAudioContent) filling the page and passes the page calls on to it. The audio-to-text
 * direction, which the tab offers when TextToAudioShowIndex is 0, has no panel yet.
 */
using System.Windows.Forms;

namespace Zenvitor.AudioRecorder.Controls
{
    public class AudioTextContent : BaseContent
    {
        private TextAudioContent textAudio;

        public AudioTextContent()
        {
            this.textAudio = new TextAudioContent();
            this.textAudio.Dock = DockStyle.Fill;
            this.textAudio.Name = "textAudio";
            this.Controls.Add(this.textAudio);
            this.Name = "AudioTextContent";
        }

        public override void OnInitialize()
        {
            base.OnInitialize();
            this.textAudio.OwnerForm = this.OwnerForm;
            this.textAudio.OnInitialize();
        }

        public override void OnShow(int childTabIndex)
        {
            base.OnShow(childTabIndex);
            this.textAudio.OnShow(childTabIndex);
        }

        public override void OnFormClosing()
        {
            base.OnFormClosing();
            this.textAudio.OnFormClosing();
        }
    }
}
