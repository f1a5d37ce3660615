/*
 * Declares the parameterless callback type that hotkey handlers use.
 */
namespace Zenvitor.AudioRecorder.Processors
{
    public delegate void HotKeyHandler();
}
