/*
 * A borderless form that asks the system for a drop shadow. FrameForm draws everything else.
 */
using System.Windows.Forms;

namespace Zenvitor.AudioRecorder.BaseForms
{
    public class ShadowedForm : Form
    {
        private const int CS_DROPSHADOW = 0x00020000;

        public ShadowedForm()
        {
            this.FormBorderStyle = FormBorderStyle.None;
        }

        protected override CreateParams CreateParams
        {
            get
            {
                CreateParams p = base.CreateParams;
                p.ClassStyle |= CS_DROPSHADOW;
                return p;
            }
        }

        /// <summary>
        /// Closes the form; the close button and the owners of popups call this.
        /// </summary>
        public void DoClose()
        {
            Close();
        }
    }
}
