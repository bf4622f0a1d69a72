/*
 * Resolves the logging service and the JavaScript and CSS compressors through ServiceFactory.Get,
 * so the caller receives whatever implementations ServiceFactory holds for those interfaces; the
 * class keeps no state of its own.
 */
namespace Jallavik.Cms.Framework.UI
{
    using Jallavik.Cms.Framework.UI.Registration;

    /// <summary>
    /// Handles creation of service references for css and javascript registration.
    /// </summary>
    public class RegistrationFactory
    {
        public static  ILogService CreateLogService()
        {
            return ServiceFactory.Get<ILogService>();
        }

        public static IJavaScriptCompressor CreateJavaScriptCompressor()
        {
            return ServiceFactory.Get<IJavaScriptCompressor>();
        }

        public static ICssCompressor CreateCssCompressor()
        {
            return ServiceFactory.Get<ICssCompressor>();
        }
    }
}
