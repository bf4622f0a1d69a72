namespace Jallavik.Cms.Framework.UI
{
    using System;
    using System.Text;
    using System.Web;

    /// <summary>
    /// Serves the scripts or style sheets that registration hands to the browser by id
    /// (JavaScriptResolver.HandlerPath, CssResolver.HandlerPath): "?id=" one id, or the ids of an
    /// aggregated tag joined with "+", their contents one after the other, as
    /// JallavikJsControl.CacheJs and JallavikCssControl.CacheCss keep them. An id that the cache no
    /// longer holds is read again from the path the registration store keeps (RebuildRegistration);
    /// an id unknown to both is answered 404.
    /// </summary>
    public abstract class RegistrationHandler : IHttpHandler
    {
        protected abstract RegisterUtilities.MinificationFormat Format { get; }

        protected abstract string ContentType { get; }

        public bool IsReusable
        {
            get { return true; }
        }

        public void ProcessRequest(HttpContext context)
        {
            // "+" in a query string reads as a space.
            string[] ids = (context.Request.QueryString["id"] ?? string.Empty).Split(new[] { '+', ' ' }, StringSplitOptions.RemoveEmptyEntries);
            var content = new StringBuilder();
            foreach (string id in ids)
            {
                string contents = Contents(id.ToLowerInvariant());
                if (contents == null)
                {
                    context.Response.StatusCode = 404;
                    return;
                }
                content.AppendLine(contents);
            }

            if (ids.Length == 0)
            {
                context.Response.StatusCode = 404;
                return;
            }
            context.Response.ContentType = ContentType;
            context.Response.Write(content.ToString());
        }

        private string Contents(string id)
        {
            // The handler stands for the control that registered the file in compression messages.
            var proxy = new CacheControlProxy { TypeProxy = GetType().Name };
            if (RegisterUtilities.GetRegistrationItem(id) == null)
            {
                return RegisterUtilities.RebuildRegistration(proxy, id, Format).Contents;
            }
            var configuration = ServiceFactory.CreateUiConfigurationService();
            return Format == RegisterUtilities.MinificationFormat.Js
                ? JallavikJsControl.CacheJs(proxy, id, configuration.AllowJavaScriptMinification)
                : JallavikCssControl.CacheCss(proxy, id, configuration.AllowCssMinification);
        }
    }

    /// <summary>The registered scripts: {UIPath}/js/jallavik.javascript.ashx and {WorkareaPath}/js/jallavik-javascript.ashx.</summary>
    public class JavaScriptRegistrationHandler : RegistrationHandler
    {
        protected override RegisterUtilities.MinificationFormat Format
        {
            get { return RegisterUtilities.MinificationFormat.Js; }
        }

        protected override string ContentType
        {
            get { return "text/javascript"; }
        }
    }

    /// <summary>The registered style sheets: {UIPath}/css/jallavik.stylesheet.ashx.</summary>
    public class CssRegistrationHandler : RegistrationHandler
    {
        protected override RegisterUtilities.MinificationFormat Format
        {
            get { return RegisterUtilities.MinificationFormat.Css; }
        }

        protected override string ContentType
        {
            get { return "text/css"; }
        }
    }
}
