/*
 * Builds the outline paths that the forms and controls fill, draw and clip with.
 */
using System.Drawing;
using System.Drawing.Drawing2D;

namespace Zenvitor.AudioRecorder.BaseForms
{
    public static class GraphicsPathHelper
    {
        /// <summary>
        /// A rectangle with round corners. radius is the width of each corner arc (FrameForm passes
        /// twice the corner radius). correction takes one pixel off the width and height, so an
        /// outline drawn with a one-pixel pen stays inside the rectangle.
        /// </summary>
        public static GraphicsPath CreatePath(Rectangle rect, int radius, RoundStyle style, bool correction)
        {
            if (correction)
            {
                rect.Width--;
                rect.Height--;
            }
            GraphicsPath path = new GraphicsPath();
            radius = System.Math.Min(radius, System.Math.Min(rect.Width, rect.Height));
            if (style == RoundStyle.None || radius <= 0)
            {
                path.AddRectangle(rect);
                return path;
            }
            path.AddArc(rect.X, rect.Y, radius, radius, 180, 90);
            path.AddArc(rect.Right - radius, rect.Y, radius, radius, 270, 90);
            path.AddArc(rect.Right - radius, rect.Bottom - radius, radius, radius, 0, 90);
            path.AddArc(rect.X, rect.Bottom - radius, radius, radius, 90, 90);
            path.CloseFigure();
            return path;
        }
    }
}
