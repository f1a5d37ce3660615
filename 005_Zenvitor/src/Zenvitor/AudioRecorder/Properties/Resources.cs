/*
 * The program's own pictures: the lock, alert and award pictures of the registration screens
 * (with their _x2 forms for the large theme) and the two parts of the main menu background.
 * Every entry is a blank placeholder made in code (Resource.Placeholder): no image data is shipped.
 */
using System.Drawing;
using Zenvitor.AudioRecorder.Resource;
using Zenvitor.AudioRecorder.Resource.Configure;

namespace Zenvitor.AudioRecorder.Properties
{
    internal static class Resources
    {
        public static Bitmap _lock => Placeholder.Image();
        public static Bitmap _lock_x2 => Placeholder.Image(ImageSize.Large, ImageSize.Large);
        public static Bitmap alert => Placeholder.Image();
        public static Bitmap alert_x2 => Placeholder.Image(ImageSize.Large, ImageSize.Large);
        public static Bitmap award => Placeholder.Image();
        public static Bitmap award_x2 => Placeholder.Image(ImageSize.Large, ImageSize.Large);

        /// <summary>
        /// Nine-slice frame of the main menu: MainMenuBkg cuts 8 to 9 pixel borders from it.
        /// </summary>
        public static Bitmap main_menu_bkg => Placeholder.Image(ImageSize.Large, ImageSize.Large);

        /// <summary>
        /// The pointer above the main menu, drawn at 11 x 10.
        /// </summary>
        public static Bitmap main_menu_tri => Placeholder.Image(11, 10);
    }
}
