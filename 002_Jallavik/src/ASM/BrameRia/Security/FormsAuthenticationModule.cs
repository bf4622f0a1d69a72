/*
 * Requires an Authorization header whose scheme word is "forms", decodes the Base64
 * "user:password" after it, and passes the pair to the overridable Authenticate. A missing header,
 * another scheme or failed credentials writes a 401 and completes the request. Completing the
 * request sends control to EndRequest, where any 401 response gets a Forms challenge header.
 */
using System;
using System.Web;

namespace Jallavik.ASM.BrameRia.Security
{
    class FormsAuthenticationModule : IHttpModule
    {
        public void Init(HttpApplication application)
        {
            application.AuthenticateRequest
                += new EventHandler(app_OnAuthenticateRequest);
            application.EndRequest
                += new EventHandler(app_OnEndRequest);
        }

        private void app_OnAuthenticateRequest(Object source, EventArgs eventArgs)
        {
            HttpApplication app = (HttpApplication)source;
            string authHeader = app.Request.Headers["Authorization"];
            // The null test comes first, so Substring is never called on a missing header.
            if ((authHeader == null) || (authHeader.Substring(0, 5).ToLower() != "forms"))
                Unauthorized();
            else
            {
                // The scheme word is followed by "user:password" in Base64, as Basic sends it.
                string[] values = new System.Text.UTF8Encoding().GetString(Convert.FromBase64String(authHeader.Substring(6))).Split(':');
                if (!Authenticate(values[0], values[1]))
                    Unauthorized();
            }
        }

        /// <summary>
        /// Virtual, so a subclass can supply its own credential check.
        /// </summary>
        protected virtual bool Authenticate(string userName, string password)
        {
            return (userName == "User1" && password == "pwd");
        }

        private void Unauthorized()
        {
            HttpResponse response = HttpContext.Current.Response;
            response.StatusCode = 401;
            response.StatusDescription = "Unauthorized";
            response.Write("401 Unauthorized");
            // Jumps to EndRequest, skipping the remaining pipeline events.
            HttpContext.Current.ApplicationInstance.CompleteRequest();
        }

        private void app_OnEndRequest(Object source, EventArgs eventArgs)
        {
            HttpApplication app = (HttpApplication)source;
            // Keyed on the status code alone, so a 401 set elsewhere in the pipeline also gets the
            // challenge.
            if (app.Response.StatusCode == 401)
                app.Response.AppendHeader("WWW-Authenticate", "Forms Realm=\"CMS 400 Server\"");
        }

        #region IHttpModule Members

        public void Dispose() { }

        #endregion
    }
}
