// Stand-in for ImageGalleryInterop, the interop assembly of the image gallery's COM image resizer
// (no COM here, and no registry serves it). CImageResizerClass does the work with System.Drawing.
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
    }
}
