using System.Drawing.Imaging;
using System.IO;
using System.Web;
using System.Web.SessionState;

namespace Jallavik.Cms.Controls
{
    /// <summary>
    /// The Captcha control's image ({AppPath}captchaImage.aspx): the code the control keeps in the
    /// session (Session["EkCaptcha"]) drawn by EkCaptcha at the size the control shows it, as PNG.
    /// A session without a code is answered 404.
    /// </summary>
    public class CaptchaImageHandler : IHttpHandler, IReadOnlySessionState
    {
        public bool IsReusable
        {
            get { return true; }
        }

        public void ProcessRequest(HttpContext context)
        {
            string code = context.Session == null ? null : context.Session["EkCaptcha"] as string;
            if (string.IsNullOrEmpty(code))
            {
                context.Response.StatusCode = 404;
                return;
            }

            Write(context, new EkCaptcha(code, 200, 45));
        }

        /// <summary>Answers the captcha's image as PNG, not to be cached, and disposes of it.</summary>
        internal static void Write(HttpContext context, EkCaptcha captcha)
        {
            try
            {
                using (MemoryStream png = new MemoryStream())
                {
                    captcha.Image.Save(png, ImageFormat.Png);
                    context.Response.Cache.SetCacheability(HttpCacheability.NoCache);
                    context.Response.ContentType = "image/png";
                    context.Response.BinaryWrite(png.ToArray());
                }
            }
            finally
            {
                captcha.Dispose();
            }
        }
    }
}
