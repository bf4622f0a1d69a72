/*
 * Renders a distorted text image for a challenge check and generates the random code to put in it.
 * Each constructor stores the text, validates the size, optionally vets the font family and
 * colours, then draws the bitmap at once, so Image is ready after construction and the object owns
 * it until Dispose. Drawing fills a hatched background, shrinks a bold font until the text fits
 * the width, warps the text outline through four random corners and scatters small ellipses as
 * noise. GenerateRandomCode needs no instance and draws its characters from a cryptographic
 * generator.
 */
using System;
using System.Text;
using System.Linq;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Drawing.Imaging;
using System.Security.Cryptography;
using Jallavik.Cms.Common;

namespace Jallavik.Cms.Controls
{
    public class EkCaptcha
    {
        private string text;
        private int width;
        private int height;
        private string familyName;
        private Bitmap image;

        private Color bgColor = Color.FromArgb(211,211,211);
        private Color foreColor = Color.FromArgb(66,33,0);

        /// <summary>
        /// System.Random drives only the visual distortion and noise; the code text itself comes
        /// from GenerateRandomCode.
        /// </summary>
        private Random random = new Random();

        // accessors
        public string Text { get { return text; } }
        public Bitmap Image { get { return image; } }
        public int Width { get { return width; } }
        public int Height { get { return height; } }
        public Color BackgroundColor { get { return bgColor; } }
        public Color ForeColor { get { return foreColor; } }

        // constructors
        public EkCaptcha(string s, int width, int height)
        {
            this.text = s;
            SetDimensions(width, height);
            GenerateImage();
        }

        public EkCaptcha(string s, int width, int height, string familyName)
        {
            this.text = s;
            SetDimensions(width, height);
            SetFamilyName(familyName);
            GenerateImage();
        }

        public EkCaptcha(string s, int width, int height, string familyName, Color foreColor, Color backgroundColor)
        {
            this.text = s;
            SetDimensions(width, height);
            SetFamilyName(familyName);
            this.foreColor = foreColor;
            this.bgColor = backgroundColor;
            GenerateImage();
        }

        // destructor
        ~EkCaptcha()
        {
            // The finalizer path passes false, so the bitmap is not touched from the finalizer
            // thread.
            Dispose(false);
        }

        public void Dispose()
        {
            // Finalization is suppressed first, so the finalizer cannot run Dispose a second time
            // after this call.
            System.GC.SuppressFinalize(this);
            Dispose(true);
        }

        // the bulk of the clean-up code is implemented in Dispose()
        protected virtual void Dispose(bool disposing)
        {
            if (disposing)
            {
                image.Dispose();
            }
        }

        // initialization methods
        void SetDimensions(int width, int height)
        {
            // check if the width and height are valid
            if (width <= 0)
                throw new ArgumentOutOfRangeException("width", width, "Argument out of range, must be greater than zero.");
            if (height <= 0)
                throw new ArgumentOutOfRangeException("height", height, "Argument out of range, must be greater than zero.");

            this.width = width;
            this.height = height;
        }

        void SetFamilyName(string familyName)
        {
            try
            {
                // Test to see if it is a valid family name
                if (familyName != null)
                {
                    // Constructing a Font is the validity test: an unknown family throws, and the
                    // catch falls back to the generic serif family name.
                    System.Drawing.Font font = new System.Drawing.Font(familyName, 12);
                    this.familyName = familyName;
                    font.Dispose();
                }
                else
                    this.familyName = FontFamily.GenericSerif.Name;
            }
            catch
            {
                this.familyName = FontFamily.GenericSerif.Name;
            }
        }

        // image generation method
        void GenerateImage()
        {
            // create a new 32-bit bitmap image
            Bitmap bitmap = new Bitmap(
                width, height, PixelFormat.Format32bppArgb);

            // create a graphics object for drawing
            Graphics g = Graphics.FromImage(bitmap);
            g.SmoothingMode = SmoothingMode.AntiAlias;
            Rectangle rect = new Rectangle(0, 0, width, height);

            // fill in the background
            Color color1 = BackgroundColor;
            // Both hatch colours are the background colour, so the confetti pattern fills as one
            // solid colour; the text brush below works the same way with ForeColor.
            Color color2 = BackgroundColor;
            HatchBrush hatchBrush = new HatchBrush(
                HatchStyle.SmallConfetti, color1, color2);
            g.FillRectangle(hatchBrush, rect);

            // set up the text font
            SizeF size;
            // Starts one above the image height because the loop decrements before its first try;
            // for a 50-pixel-high image the first font is 50 points, and it shrinks by one point
            // until MeasureString reports a width no wider than the image.
            float fontSize = rect.Height + 1;
            System.Drawing.Font font;
            // adjust the font size until the text fits within the image
            do
            {
                fontSize--;
                font = new System.Drawing.Font(
                    familyName, fontSize, FontStyle.Bold);
                size = g.MeasureString(text, font);
            } while (size.Width > rect.Width);

            // set up the text format
            StringFormat format = new StringFormat();
            format.Alignment = StringAlignment.Center;
            format.LineAlignment = StringAlignment.Center;

            // create a path using the text and warp it randomly
            GraphicsPath path = new GraphicsPath();
            // The path is built at the final font size and centred in the whole rectangle by the
            // StringFormat.
            path.AddString( text, font.FontFamily, (int) font.Style, font.Size, rect, format);
            float v = 4F;
            // Each destination corner moves inward by up to a quarter of the image size: for a 200
            // by 50 image the top-left point lands between (0,0) and (49.75,12.25), and the other
            // corners mirror that from the far edges.
            PointF[] points ={
                new PointF( random.Next(rect.Width) / v, 
                    random.Next(rect.Height) / v),
                new PointF(rect.Width - random.Next(rect.Width) / v, 
                    random.Next(rect.Height) / v),
                new PointF( random.Next(rect.Width) / v, 
                    rect.Height - random.Next(rect.Height) / v),
                new PointF(rect.Width - random.Next(rect.Width) / v, 
                    rect.Height - random.Next(rect.Height) / v)
            };
            Matrix matrix = new Matrix();
            matrix.Translate(0F, 0F);
            GraphicsPath warped = (GraphicsPath)path.Clone();
            // Warping a clone keeps the unwarped path available for the fallback below.
            warped.Warp( points, rect, matrix, WarpMode.Perspective, 0F);
            // Mono's GDI+ (libgdiplus) has no warp and leaves the path without extent: the text is
            // then drawn unwarped.
            if (warped.GetBounds().Width > 0)
                path = warped;

            // draw the text
            Color color3 = ForeColor;
            Color color4 = ForeColor;
            hatchBrush = new HatchBrush(
                HatchStyle.LargeConfetti, color3, color4);

            g.FillPath(hatchBrush, path);

            // add some random noise
            int m = Math.Max(rect.Width, rect.Height);
            // The noise count scales with area: a 200 by 50 image gets 10000 / 30, truncated to
            // 333 ellipses, each 0 to m / 50 minus one pixels wide and high, here 0 to 3; below 50
            // pixels m / 50 is 0 and Random.Next(0) returns 0, giving zero-size ellipses.
            for (int i = 0; i < (int) (rect.Width * rect.Height / 30F); i++)
            {
                int x = random.Next(rect.Width);
                int y = random.Next(rect.Height);
                int w = random.Next(m / 50);
                int h = random.Next(m / 50);
                g.FillEllipse(hatchBrush, x, y, w, h);
            }

            // clean up
            font.Dispose();
            hatchBrush.Dispose();
            // The bitmap itself is not disposed here; it becomes Image and is released by Dispose.
            g.Dispose();

            // set the image
            image = bitmap;
        }

        /// <summary>
        /// Builds the code one character at a time: NumbersOnly appends a digit 0 to 9, AlphaOnly a
        /// letter picked by index from alphaOnly, and any other type an entry from alphaNumeric. A
        /// zero or negative numberOfChars returns an empty string.
        /// </summary>
        public static string GenerateRandomCode(Common.EkEnumeration.CaptchaType ctype, int numberOfChars)
        {
            string s = "";
            // Both sets omit upper-case O and lower-case i and o, and alphaNumeric also omits the
            // digit 0.
            string alphaOnly = "ABCDEFGHIJKLMNPQRSTUVWXYZabcdefghjklmnpqrstuvwxyz";
            string alphaNumeric = "123456789ABCDEFGHIJKLMNPQRSTUVWXYZabcdefghjklmnpqrstuvwxyz";

            using (RandomNumberGenerator r = RandomNumberGenerator.Create())
            {
                for (int i = 0; i < numberOfChars; i++)
                {
                    if (ctype == EkEnumeration.CaptchaType.NumbersOnly)
                    {
                        s += NextSecure(r, 10).ToString();
                    }
                    else if (ctype == EkEnumeration.CaptchaType.AlphaOnly)
                    {
                        s += alphaOnly.Substring(NextSecure(r, 48), 1);
                    }
                    else
                    {
                        s += alphaNumeric.Substring(NextSecure(r, 57), 1);
                    }
                }
            }
            return s;
        }

        /// <summary>
        /// Turns four random bytes into an unsigned 32-bit value and reduces it modulo maxValue, so
        /// the result lies in 0 to maxValue - 1; for example, 1000003 % 10 gives 3.
        /// </summary>
        private static int NextSecure(RandomNumberGenerator rng, int maxValue)
        {
            byte[] bytes = new byte[4];
            rng.GetBytes(bytes);
            uint value = BitConverter.ToUInt32(bytes, 0);
            return (int)(value % (uint)maxValue);
        }
    }
}
