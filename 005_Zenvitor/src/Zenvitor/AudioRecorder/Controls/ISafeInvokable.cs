/*
 * A window that runs callbacks from other threads on its UI thread. The processors hold the main
 * window as one, so they need not know its type.
 */
namespace Zenvitor.AudioRecorder.Controls
{
    public interface ISafeInvokable
    {
        /// <summary>
        /// Runs callback on the UI thread and returns when it has run.
        /// </summary>
        void SafeInvokeCallback(SafeCallback callback);
    }
}
