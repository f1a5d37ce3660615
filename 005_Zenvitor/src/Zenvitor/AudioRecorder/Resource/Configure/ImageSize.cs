/*
 * Sizes of the placeholder pictures: the normal theme uses 16 pixel pictures, the large
 * (double resolution) theme twice that.
 */
namespace Zenvitor.AudioRecorder.Resource.Configure
{
    internal static class ImageSize
    {
        public const int Normal = 16;
        public const int Large = 2 * Normal;
    }
}
