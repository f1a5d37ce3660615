/*
 * The pages of the main window, one per navigation item.
 */
namespace Zenvitor.AudioRecorder.Controls
{
    public enum ContentType
    {
        Index,
        Library,
        Search,
        Download,
        Radio,
        AudioText
    }
}
