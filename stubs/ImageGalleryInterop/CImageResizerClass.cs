// Stand-in for ImageGalleryInterop, the interop assembly of the image gallery's COM image resizer
// (no COM here, and no registry serves it). CImageResizerClass does the work with System.Drawing.
using System;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;

namespace ImageGalleryInterop
{
    public class CImageResizerClass
    {
        /// <summary>Turns the image file clockwise by the angle (a multiple of 90 degrees) and saves it in its own format.</summary>
        public void RotateImageFile(string path, int angle)
        {
            RotateFlipType turn;
            switch (((angle % 360) + 360) % 360)
            {
                case 90: turn = RotateFlipType.Rotate90FlipNone; break;
                case 180: turn = RotateFlipType.Rotate180FlipNone; break;
                case 270: turn = RotateFlipType.Rotate270FlipNone; break;
                default: return;
            }
            byte[] original = File.ReadAllBytes(path);
            using (var input = new MemoryStream(original))
            using (var image = Image.FromStream(input))
            {
                ImageFormat format = image.RawFormat;
                image.RotateFlip(turn);
                image.Save(path, format);
            }
        }

        /// <summary>
        /// Scales the image file to width by height (a value below 1 follows the other with the
        /// image's proportions; both below 1 keep its size), turns it by angle (a multiple of 90
        /// degrees; -1 none) and saves it in its own format, with a thumbnail thumbnailWidth wide
        /// beside it as thumb_ and its name.
        /// </summary>
        public void ModifyImageFile(string path, int width, int height, int angle, int thumbnailWidth)
        {
            if (angle > 0)
            {
                RotateImageFile(path, angle);
            }
            byte[] original = File.ReadAllBytes(path);
            using (var input = new MemoryStream(original))
            using (var image = Image.FromStream(input))
            {
                ImageFormat format = image.RawFormat;
                if (width > 0 || height > 0)
                {
                    Save(image, width, height, path, format);
                }
                if (thumbnailWidth > 0)
                {
                    Save(image, thumbnailWidth, 0, Path.Combine(Path.GetDirectoryName(path), "thumb_" + Path.GetFileName(path)), format);
                }
            }
        }

        private static void Save(Image image, int width, int height, string path, ImageFormat format)
        {
            if (width < 1) width = Math.Max(1, image.Width * height / image.Height);
            if (height < 1) height = Math.Max(1, image.Height * width / image.Width);
            using (var scaled = new Bitmap(image, width, height))
            {
                scaled.Save(path, format);
            }
        }
    }
}
