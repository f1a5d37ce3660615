/*
 * The fonts of the interface, named by their height in pixels at 96 DPI: Font12 is the 9 point
 * font of the designers. They are created once and shared, so nobody disposes them.
 */
using System.Drawing;

namespace Zenvitor.AudioRecorder
{
    public static class Fonts
    {
        private const string FamilyName = "Microsoft YaHei UI";

        public static readonly Font Font11 = Create(11, FontStyle.Regular);
        public static readonly Font Font12 = Create(12, FontStyle.Regular);
        public static readonly Font Font12Bold = Create(12, FontStyle.Bold);
        public static readonly Font Font12Italic = Create(12, FontStyle.Italic);
        public static readonly Font Font14 = Create(14, FontStyle.Regular);
        public static readonly Font Font14Bold = Create(14, FontStyle.Bold);
        public static readonly Font Font16 = Create(16, FontStyle.Regular);
        public static readonly Font Font16Bold = Create(16, FontStyle.Bold);
        public static readonly Font Font18Bold = Create(18, FontStyle.Bold);
        public static readonly Font Font24Bold = Create(24, FontStyle.Bold);

        /// <summary>
        /// Points scale with the screen DPI, so 12 px at 96 DPI is 9 points everywhere.
        /// </summary>
        private static Font Create(int pixels, FontStyle style)
        {
            return new Font(FamilyName, pixels * 0.75F, style);
        }
    }
}
