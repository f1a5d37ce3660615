/*
 * A one-line text box in a rounded frame.
 */
using System.Windows.Forms;

namespace Zenvitor.AudioRecorder.Controls
{
    public class RoundTextBox : RoundFrame
    {
        public RoundTextBox()
            : base(new TextBox() { BorderStyle = BorderStyle.None })
        {
        }

        /// <summary>
        /// ReadOnly passes through to the TextBox given to RoundFrame by the constructor; the cast
        /// relies on Inner being that TextBox.
        /// </summary>
        public bool ReadOnly
        {
            get { return ((TextBox)Inner).ReadOnly; }
            set { ((TextBox)Inner).ReadOnly = value; }
        }
    }
}
