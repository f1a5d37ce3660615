/*
 * A drop-down list (pick one of the items, no typing) in a rounded frame. Callers fill and read
 * it through ComboBox.
 */
using System.Windows.Forms;

namespace Zenvitor.AudioRecorder.Controls
{
    public class RoundDropDownList : RoundFrame
    {
        public RoundDropDownList()
            : base(new ComboBox() { DropDownStyle = ComboBoxStyle.DropDownList, FlatStyle = FlatStyle.Flat })
        {
        }

        public ComboBox ComboBox
        {
            get { return (ComboBox)Inner; }
        }
    }
}
