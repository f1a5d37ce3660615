/*
 * A row of a DataGridViewWithCustomSelect that says which of its cells shows the selection box.
 */
using System.Windows.Forms;

namespace Zenvitor.AudioRecorder.Controls
{
    public class DataGridViewCustomSelectRow : DataGridViewRow
    {
        public DataGridViewCustomSelectRow()
        {
            this.CustomCheckCellIndex = -1;
        }

        /// <summary>
        /// The index of the one check cell that shows a box, -1 for none.
        /// </summary>
        public int CustomCheckCellIndex { get; set; }

        public override object Clone()
        {
            DataGridViewCustomSelectRow row = (DataGridViewCustomSelectRow)base.Clone();
            row.CustomCheckCellIndex = this.CustomCheckCellIndex;
            return row;
        }
    }
}
