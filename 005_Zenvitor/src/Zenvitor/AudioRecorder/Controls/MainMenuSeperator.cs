/*
 * The line between groups of items in a MenuBaseForm menu: a thin control filled with its
 * BackColor.
 */
using System.Windows.Forms;

namespace Zenvitor.AudioRecorder.Controls
{
    public class MainMenuSeperator : Control
    {
    }
}
