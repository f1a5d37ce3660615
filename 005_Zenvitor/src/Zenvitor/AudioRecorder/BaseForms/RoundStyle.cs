/*
 * Which corners of a rectangle GraphicsPathHelper rounds.
 */
namespace Zenvitor.AudioRecorder.BaseForms
{
    public enum RoundStyle
    {
        /// <summary>
        /// A plain rectangle.
        /// </summary>
        None,
        /// <summary>
        /// All four corners rounded.
        /// </summary>
        All
    }
}
