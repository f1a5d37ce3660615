/*
 * Blank pictures and icons made in code. The resource classes (ResourceCustom, ResourceEditor,
 * Properties.Resources) return these instead of shipped image data: every picture is fully
 * transparent, so the theme's colours and texts show through.
 */
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using Zenvitor.AudioRecorder.Resource.Configure;

namespace Zenvitor.AudioRecorder.Resource
{
    public static class Placeholder
    {
        private static readonly object syncRoot = new object();
        private static readonly Dictionary<Size, Bitmap> images = new Dictionary<Size, Bitmap>();
        private static Icon icon;

        /// <summary>
        /// A transparent w x h bitmap. One instance is kept per size and handed to every caller,
        /// so callers must not dispose or draw on it.
        /// </summary>
        public static Bitmap Image(int w = ImageSize.Normal, int h = ImageSize.Normal)
        {
            lock (syncRoot)
            {
                Bitmap bmp;
                if (!images.TryGetValue(new Size(w, h), out bmp))
                {
                    bmp = new Bitmap(w, h, PixelFormat.Format32bppArgb);
                    images[new Size(w, h)] = bmp;
                }
                return bmp;
            }
        }

        /// <summary>
        /// A transparent 16 x 16 icon, built as a one-image .ico in memory: 32-bit pixels that are
        /// all zero, and an AND mask that is all ones.
        /// </summary>
        public static Icon Icon()
        {
            lock (syncRoot)
            {
                if (icon == null)
                {
                    const int size = 16;
                    const int pixelBytes = size * size * 4, maskBytes = size * 4;
                    const int imageBytes = 40 + pixelBytes + maskBytes;
                    using (var ms = new MemoryStream())
                    using (var w = new BinaryWriter(ms))
                    {
                        // ICONDIR, then one ICONDIRENTRY whose image starts right after it (6 + 16 bytes)
                        w.Write((short)0); w.Write((short)1); w.Write((short)1);
                        w.Write((byte)size); w.Write((byte)size); w.Write((byte)0); w.Write((byte)0);
                        w.Write((short)1); w.Write((short)32); w.Write(imageBytes); w.Write(22);
                        // BITMAPINFOHEADER; the height counts the pixel rows and the mask rows
                        w.Write(40); w.Write(size); w.Write(size * 2); w.Write((short)1); w.Write((short)32);
                        w.Write(0); w.Write(pixelBytes + maskBytes); w.Write(0); w.Write(0); w.Write(0); w.Write(0);
                        w.Write(new byte[pixelBytes]);
                        for (int i = 0; i < maskBytes; i++) w.Write((byte)0xFF);
                        w.Flush();
                        ms.Position = 0;
                        icon = new Icon(ms);
                    }
                }
                return icon;
            }
        }
    }
}
