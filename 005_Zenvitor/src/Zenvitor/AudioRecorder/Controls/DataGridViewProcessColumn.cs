/*
 * The column that shows each row's progress.
 */
using System.Windows.Forms;

namespace Zenvitor.AudioRecorder.Controls
{
    public class DataGridViewProcessColumn : DataGridViewColumn
    {
        public DataGridViewProcessColumn()
            : base(new DataGridViewProcessCell())
        {
        }
    }
}
