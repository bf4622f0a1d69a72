/*
 * Guards DAV requests with HTTP Basic authentication. On AuthenticateRequest, work-area paths and
 * paths outside the DAV root pass without any check. Other requests have their Authorization
 * header decoded, and then either get a GenericPrincipal or are marked invalid and ended with 401.
 * The bIsValidRequest flag carries that verdict from the authenticate handler to the EndRequest
 * handler, which adds the Basic challenge header to any 401. The overridable Authenticate checks
 * the password against a stored hash or a numeric publish password.
 */
using System;
using System.Web;
using System.Security.Principal;
using System.Data;
using Jallavik.Cms.Common;
using EkDavProtocol = Jallavik.ASM.EkDavProtocol;
using Jallavik.Cms;
using Jallavik.Crypto;

namespace Jallavik.ASM.BrameRia.Security {
    class BasicAuthenticationModule : IHttpModule {
        public void Init(HttpApplication application) {
            // bIsValidRequest starts true, so EndRequest adds no challenge unless the status is
            // 401 or the authenticate handler clears the flag.
            bIsValidRequest = true;
            bIsDavMethodNonContent = true;
            application.AuthenticateRequest
            += new EventHandler(app_OnAuthenticateRequest);
            application.EndRequest
                += new EventHandler(app_OnEndRequest);
        }

        private bool bIsValidRequest;
        private bool bIsDavMethodNonContent;

        private void app_OnAuthenticateRequest(Object source, EventArgs eventArgs) {
            HttpApplication app = (HttpApplication)source;
            bIsDavMethodNonContent = false;
            bIsValidRequest = true;

			// Work-area paths return here unchecked, whatever the Authorization header holds.
			if (app.Request.AppRelativeCurrentExecutionFilePath.ToLower().StartsWith("~" + EkDavProtocol.Constants.imaginaryWorkAreaRoot) ||
				app.Request.AppRelativeCurrentExecutionFilePath.ToLower().StartsWith("~" + EkDavProtocol.Constants.imaginaryWorkAreaExpRoot)) {
				// if the host is **** Explorer ****
				return;
			}

            // Only paths that start with "~" plus the root-with-slash-end constant, or end with
            // "~" plus the root-with-slash constant, go on to the credential check. Every other
            // path returns unchecked.
            if (!app.Request.AppRelativeCurrentExecutionFilePath.ToLower().StartsWith(
                "~" + EkDavProtocol.Constants.imaginaryRootWithSlashEnd)
                && !app.Request.AppRelativeCurrentExecutionFilePath.ToLower().EndsWith(
                "~" + EkDavProtocol.Constants.imaginaryRootWithSlash)) {
                // if the host is Copy to URL
				return;
            }

            string authHeader = app.Request.Headers["Authorization"];
            if (authHeader != null) {
                if ((authHeader.Substring(0, 5).ToLower() == "basic")) {
                    // Skips the five-letter scheme word and the space after it, leaving the Base64
                    // "user:password" text.
                    string encodedCredentials = authHeader.Substring(6);
                    byte[] credentials = Convert.FromBase64String(encodedCredentials);
                    string[] values = new System.Text.UTF8Encoding().GetString(credentials).Split(':');

                    // The text is split on every colon, so only the part between the first and
                    // second colon becomes the password.
                    string userName = values[0];
                    string password = values[1];

                    int ixOfEcmUsername = userName.IndexOf('\\');
                    if (ixOfEcmUsername != -1) {
                        userName = userName.Remove(0, ixOfEcmUsername + 1);
                    }
                    if (Authenticate(app, userName, password)) {
                        // The identity name drops every "_ekdav" occurrence, so "editor_ekdav"
                        // becomes "editor". No roles are attached.
                        app.Context.User = new GenericPrincipal(
                            new GenericIdentity(userName.Replace(@"_ekdav", @"")), null);
                    } else {
                        bIsValidRequest = false;
                        Unauthorized(app);
                    }
                    return;
                }
            }

            // Reached when the header is missing or names a scheme other than Basic.
            bIsValidRequest = false;
            Unauthorized(app);
        }

        /// <summary>
        /// Authenticate credentials
        /// </summary>
        /// <param name="userName">User's login id</param>
        /// <param name="password">User's password</param>
        /// <returns>true is credentials authenticate, otherwise false</returns>
        protected virtual bool Authenticate(
            HttpApplication app, string userName, string password) {
            string hashedPassword = "";
            int passwordUsedForPublish = 0;

            // GetFileName keeps the text after the last slash or backslash. The "_ekdav" suffix
            // stays on for the password lookup.
            string ekmlUserName = System.IO.Path.GetFileName(userName);

            AuthenticateHelper.GetPassword(app, ekmlUserName, out hashedPassword,
                out passwordUsedForPublish);

            // Passes if the password matches the stored hash. It also passes if the login ends in
            // "_ekdav", the publish number is not -1, and the password is that number's decimal
            // text, e.g. 4821 accepts "4821".
            return Crypto.Encryption.VerifyHash(hashedPassword, password) ||
            ( passwordUsedForPublish != -1 &&
              password == passwordUsedForPublish.ToString() &&
              userName.EndsWith("_ekdav"));
        }

        private void Unauthorized(HttpApplication app) {
            HttpResponse response = null;
            // When the context check fails, nothing is written here. EndRequest still sees
            // bIsValidRequest false and sends the 401.
            if (EkFunctions.IsContextValid()) {
                response = HttpContext.Current.Response;
            }

            if (response != null) {
                response.StatusCode = 401;
                response.StatusDescription = "Unauthorized";
                response.Write("401 Unauthorized");
                // CompleteRequest skips the remaining pipeline events and goes straight to
                // EndRequest, where the challenge header is added.
                app.CompleteRequest();
            }
        }

        private void app_OnEndRequest(Object source, EventArgs eventArgs) {
            HttpApplication app = (HttpApplication)source;
            // Also reacts to 401s set by other code, so those responses carry the Basic challenge
            // too. The flag is then reset for the next request on this instance.
            if ((app.Response.StatusCode == 401) || !bIsValidRequest) {
                app.Response.StatusCode = 401;
                app.Response.StatusDescription = "Unauthorized";
                app.Response.Write("401 Unauthorized");
                app.Response.AppendHeader("WWW-Authenticate", "Basic Realm=\"CMS 400 Server\"");
                bIsValidRequest = true;

            }
        }

        #region IHttpModule Members

        public void Dispose() { }

        #endregion
    }
}
