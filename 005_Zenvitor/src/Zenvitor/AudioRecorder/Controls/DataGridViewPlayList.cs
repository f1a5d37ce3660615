/*
 * The list that shows a play list; RecordProcessor keeps the one new recordings are added to.
 */
using System.Windows.Forms;

namespace Zenvitor.AudioRecorder.Controls
{
    public class DataGridViewPlayList : DataGridView
    {
    }
}
