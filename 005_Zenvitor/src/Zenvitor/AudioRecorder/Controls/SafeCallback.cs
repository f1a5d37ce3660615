/*
 * A callback with no arguments that a window runs on its own thread (see ISafeInvokable).
 */
namespace Zenvitor.AudioRecorder.Controls
{
    public delegate void SafeCallback();
}
