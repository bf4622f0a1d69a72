// Stand-in for the WebsitesScreenshot library (a web-page screenshot component that no package
// registry serves). It renders no page: a capture gives a blank white image of the requested size,
// so the callers' thumbnail code (043 QuickLinkRW's ThumbnailGenerator) runs end to end.
using System;
using System.Drawing;
using System.Drawing.Imaging;
using System.Threading;

namespace WebsitesScreenshot
{
    public class WebsitesScreenshot
    {
        public enum Result { Captured = 0, Failed = 1 }

        public enum ImageFormats { JPEG, PNG, BMP, GIF }

        public delegate void CaptureResultEventHandler(Result pResult);

        /// <summary>Raised when a capture started by CaptureWebpageAsync has finished.</summary>
        public event CaptureResultEventHandler CaptureResult;

        private Bitmap _image;

        public WebsitesScreenshot(string licenseKey)
        {
        }

        public int ImageWidth { get; set; } = 1024;
        public int ImageHeight { get; set; } = 768;
        public bool PreserveAspectRatio { get; set; }
        public ImageFormats ImageFormat { get; set; } = ImageFormats.JPEG;

        public Result CaptureWebpage(string url)
        {
            if (string.IsNullOrEmpty(url))
                return Result.Failed;
            _image = new Bitmap(Math.Max(1, ImageWidth), Math.Max(1, ImageHeight));
            using (var g = Graphics.FromImage(_image))
                g.Clear(Color.White);
            return Result.Captured;
        }

        public void CaptureWebpageAsync(string url)
        {
            ThreadPool.QueueUserWorkItem(_ =>
            {
                Result result = CaptureWebpage(url);
                CaptureResult?.Invoke(result);
            });
        }

        /// <summary>The last capture at ImageWidth x ImageHeight, or null before any capture.</summary>
        public Bitmap GetImage()
        {
            if (_image == null)
                return null;
            if (_image.Width != ImageWidth || _image.Height != ImageHeight)
            {
                var resized = new Bitmap(_image, Math.Max(1, ImageWidth), Math.Max(1, ImageHeight));
                _image.Dispose();
                _image = resized;
            }
            return _image;
        }

        public void SaveImage(string path)
        {
            Bitmap image = GetImage();
            if (image == null)
                throw new InvalidOperationException("No page has been captured.");
            image.Save(path, ToImageFormat(ImageFormat));
        }

        private static System.Drawing.Imaging.ImageFormat ToImageFormat(ImageFormats format)
        {
            switch (format)
            {
                case ImageFormats.PNG: return System.Drawing.Imaging.ImageFormat.Png;
                case ImageFormats.BMP: return System.Drawing.Imaging.ImageFormat.Bmp;
                case ImageFormats.GIF: return System.Drawing.Imaging.ImageFormat.Gif;
                default: return System.Drawing.Imaging.ImageFormat.Jpeg;
            }
        }
    }
}
