using System.Drawing;
using System.Web;
using System.Web.SessionState;
using Jallavik.Cms.Common;
using Jallavik.Cms.Framework.UI.Controls.ZenteTo.Widgets;

namespace Jallavik.Cms.Controls
{
    /// <summary>
    /// The ZenteTo Captcha widget's image ({UIPath}/handlers/Jallavik/Controls/ZenteTo/CaptchaImage.ashx,
    /// CaptchaBase.HandlerPath), drawn by 013's EkCaptcha: a new code of the widget's CodeLength (5
    /// when none) and CodeType, kept in the session under the widget's key ("key", its client id) for
    /// the check of the answer, drawn in the widget's FontFamily and colours at its size (200 by 50
    /// when none), as PNG. Each request draws a new code, as the widget's refresh asks.
    /// </summary>
    public class ZenteToCaptchaImageHandler : IHttpHandler, IRequiresSessionState
    {
        /// <summary>The session key of the code of the widget with the given key.</summary>
        public static string SessionKey(string key)
        {
            return "ZenteToCaptcha_" + key;
        }

        public bool IsReusable
        {
            get { return true; }
        }

        public void ProcessRequest(HttpContext context)
        {
            HttpRequest request = context.Request;
            if (string.IsNullOrEmpty(request["key"]))
            {
                context.Response.StatusCode = 400;
                return;
            }

            int length, width, height;
            CaptchaType type;
            EkEnumeration.CaptchaType kind = !System.Enum.TryParse(request["type"], out type) || type == CaptchaType.AlphaNumeric
                ? EkEnumeration.CaptchaType.AlphaNumeric
                : type == CaptchaType.Numeric ? EkEnumeration.CaptchaType.Numeric : EkEnumeration.CaptchaType.Alphabet;
            string code = EkCaptcha.GenerateRandomCode(kind, int.TryParse(request["length"], out length) && length > 0 ? length : 5);
            context.Session[SessionKey(request["key"])] = code;

            width = int.TryParse(request["width"], out width) && width > 0 ? width : 200;
            height = int.TryParse(request["height"], out height) && height > 0 ? height : 50;
            Color fore = string.IsNullOrEmpty(request["fore"]) ? Color.FromArgb(66, 33, 0) : ColorTranslator.FromHtml(request["fore"]);
            Color back = string.IsNullOrEmpty(request["back"]) ? Color.FromArgb(211, 211, 211) : ColorTranslator.FromHtml(request["back"]);
            CaptchaImageHandler.Write(context, new EkCaptcha(code, width, height, request["font"], fore, back));
        }
    }
}
