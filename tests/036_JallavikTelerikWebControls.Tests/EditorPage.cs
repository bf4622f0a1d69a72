using System;
using System.Collections.Specialized;
using System.IO;
using System.Web;
using System.Web.Hosting;
using System.Web.UI;

namespace Jallavik.Telerik.WebControls.Tests
{
    /// <summary>
    /// A page holding one editor (ID "ed"), run through the page's own request processing outside
    /// a web server. Posted, when set, is the request's form (a postback).
    /// </summary>
    public class EditorPage : Page
    {
        public NameValueCollection Posted;
        public readonly RadEditor Editor = new RadEditor { ID = "ed" };

        protected override void FrameworkInitialize()
        {
            base.FrameworkInitialize();
            Controls.Add(Editor);
        }

        protected override NameValueCollection DeterminePostBackMode()
        {
            return Posted;
        }

        // The page has no server form (Mono's HtmlForm needs the browser capabilities of a hosted
        // application); the editor's check for one is answered here.
        public override void VerifyRenderingInServerForm(Control control)
        {
        }

        /// <summary>
        /// Runs the request (a GET unless posted is given) with the user agent and returns the
        /// page's markup.
        /// </summary>
        public string Run(string userAgent)
        {
            var output = new StringWriter();
            var context = new HttpContext(new Request(output, userAgent));
            ProcessRequest(context);
            context.Response.Flush();
            return output.ToString();
        }

        private class Request : SimpleWorkerRequest
        {
            private readonly string userAgent;

            public Request(TextWriter output, string userAgent) : base("/", Path.GetTempPath(), "default.aspx", "", output)
            {
                this.userAgent = userAgent;
            }

            public override string GetKnownRequestHeader(int index)
            {
                return index == HeaderUserAgent ? userAgent : base.GetKnownRequestHeader(index);
            }
        }
    }
}
