/*
 * The column of selection boxes in a DataGridViewWithCustomSelect.
 */
using System.Windows.Forms;

namespace Zenvitor.AudioRecorder.Controls
{
    public class DataGridViewCustomCheckColumn : DataGridViewColumn
    {
        public DataGridViewCustomCheckColumn()
            : base(new DataGridViewCustomCheckCell())
        {
        }
    }
}
