/*
 * ScaleXY names the horizontal and vertical axes for scaling.
 */
using System.Windows.Forms;

namespace Zenvitor.AudioRecorder.Processors
{
    public enum ScaleXY
    {
        X,Y
    }
}
