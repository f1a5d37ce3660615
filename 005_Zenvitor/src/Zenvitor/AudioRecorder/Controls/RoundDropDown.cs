/*
 * A combo box in a rounded frame where the user may pick an item or type any text, such as the
 * genre of a tag.
 */
using System.Windows.Forms;

namespace Zenvitor.AudioRecorder.Controls
{
    public class RoundDropDown : RoundDropDownList
    {
        public RoundDropDown()
        {
            ComboBox.DropDownStyle = ComboBoxStyle.DropDown;
        }

        /// <summary>
        /// A read-only box shows its text but can be neither edited nor dropped down.
        /// </summary>
        public bool ReadOnly
        {
            get { return !ComboBox.Enabled; }
            set { ComboBox.Enabled = !value; }
        }

        /// <summary>
        /// Replaces the items; the text typed so far stays.
        /// </summary>
        public void SetItems(string[] items)
        {
            string text = ComboBox.Text;
            ComboBox.Items.Clear();
            ComboBox.Items.AddRange(items);
            ComboBox.Text = text;
        }
    }
}
