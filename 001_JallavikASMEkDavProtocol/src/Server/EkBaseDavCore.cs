/*
 * Drives the handling of one WebDAV request. Run stores the request and response, wraps them in
 * input and output streams, logs the request, then picks a handler object by HTTP method and calls
 * its HandleRequest. An EkDavProtocolException becomes the reply status, and any other exception
 * becomes a 500 whose body is the exception text. Afterwards a 204 reply is cleared and given
 * Content-Length 0, and the output stream's Write sends the result. Subclasses supply
 * GetFolderPathItem to resolve paths to items, and the static GetAuthenicationInformation reads
 * the caller's identity from a cookie separately from Run.
 */
using System;
using System.Collections;
using System.Net;
using System.Reflection;
using System.Security.Cryptography;
using System.Text;
using System.Web;
using System.Xml;

using Jallavik.ASM.EkDavProtocol;
using Jallavik.ASM.EkDavProtocol.Logger;
using Jallavik.ASM.EkDavProtocol.Response;
using Jallavik.Cms.CookieEncryption;

namespace Jallavik.ASM.EkDavProtocol.Server
{
    public abstract class EkBaseDavCore
    {
        private const string cookieName = "ecm";
        /// <summary>
        /// This table is static, so one table serves every instance; it is filled on the first
        /// processRequest call.
        /// </summary>
        private static Hashtable commandTable;
        private string assemblyLocation = null;
        private bool calculateContentLength = true;
        /// <summary>
        /// Each Run call overwrites these four fields, so they always describe the most recent
        /// request.
        /// </summary>
        private EkBaseDavRequest request;
        private IEkDavResponse response;
        private EkDavInputStream davInputStream;
        private EkDavOutputStream davOutputStream;

        protected EkBaseDavCore()
        {
            
        }

        public bool CalculateContentLength
        {
            get { return calculateContentLength; }
            set { calculateContentLength = value; }
        }

        internal EkDavInputStream FilterStreamInput
        {
            get { return davInputStream; }
        }

        internal EkDavOutputStream FilterStreamOutput
        {
            get { return davOutputStream; }
        }

        public EkBaseDavRequest Request
        {
            get { return request; }
        }

        public IEkDavResponse Response
        {
            get { return response; }
        }

        /// <summary>
        /// Builds the log text for a request: method, path and fragment on the first line, then one
        /// "Name: value" line per header. Authorization and Cookie, matched case-insensitively, are
        /// written as *** so credentials stay out of the log. The query string is not included.
        /// </summary>
        private string ToString(EkBaseDavRequest request)
        {
            StringBuilder stringBuilder = new StringBuilder();
            stringBuilder.AppendFormat("{0} ", request.HttpMethod);
            stringBuilder.AppendFormat("{0}\r\n", request.Url.AbsolutePath + request.Url.Fragment);

            foreach (string header in request.Headers.AllKeys)
            {
                bool sensitive = string.Equals(header, "Authorization", StringComparison.OrdinalIgnoreCase) ||
                                 string.Equals(header, "Cookie", StringComparison.OrdinalIgnoreCase);
                stringBuilder.AppendFormat("{0}: {1}\r\n", header, sensitive ? "***" : request.Headers[header]);
            }

            return stringBuilder.ToString();
        }

        /// <summary>
        /// Maps the method name to a handler, building the shared name table on first use. Names
        /// are upper-cased before lookup, so "propfind" matches PROPFIND. A name not in the table
        /// falls through to a 405 exception, which Run turns into the reply status.
        /// </summary>
        private EkDav processRequest(EkBaseDavRequest request, IEkDavResponse response)
        {
            if (commandTable == null)
            {
                commandTable = new Hashtable(28, 0.5f);
                commandTable.Add("OPTIONS", EkDavMethod.Options);
                commandTable.Add("PROPFIND", EkDavMethod.PropFind);
                commandTable.Add("PROPPATCH", EkDavMethod.PropPatch);
                commandTable.Add("GET", EkDavMethod.Get);
                commandTable.Add("HEAD", EkDavMethod.Head);
                commandTable.Add("PUT", EkDavMethod.Put);
                commandTable.Add("MKCOL", EkDavMethod.Mkcol);
                commandTable.Add("DELETE", EkDavMethod.Delete);
                commandTable.Add("COPY", EkDavMethod.Copy);
                commandTable.Add("MOVE", EkDavMethod.Move);
                commandTable.Add("LOCK", EkDavMethod.Lock);
                commandTable.Add("UNLOCK", EkDavMethod.Unlock);
                commandTable.Add("POST", EkDavMethod.Post);
            }

            object method = commandTable[request.HttpMethod.ToUpper()];
            if (method != null)
            {
                switch ((EkDavMethod)method)
                {
                    case EkDavMethod.Options:   return new EkDavOptions(this, request, response);
                    case EkDavMethod.PropFind:  return new EkDavPropFind(this, request, response);
                    case EkDavMethod.PropPatch: return new EkDavPropPatch(this, request, response);
                    case EkDavMethod.Get:       return new EkDavGet(this, request, response);
                    case EkDavMethod.Head:      return new EkDavHead(this, request, response);
                    case EkDavMethod.Put:       return new EkDavPut(this, request, response);
                    case EkDavMethod.Mkcol:     return new EkDavMkcol(this, request, response);
                    case EkDavMethod.Delete:    return new EkDavDelete(this, request, response);
                    case EkDavMethod.Copy:      return new EkDavCopy(this, request, response);
                    case EkDavMethod.Move:      return new EkDavMove(this, request, response);
                    case EkDavMethod.Lock:      return new EkDavLock(this, request, response);
                    case EkDavMethod.Unlock:    return new EkDavUnlock(this, request, response);
                    case EkDavMethod.Post:      return new EkDavPost(this, request, response);
                }
            }

            throw new EkDavProtocolException(405, "Method Not Allowed");
        }

        /// <summary>
        /// The request, response and streams are set first, so handlers constructed with this core
        /// find them through its properties.
        /// </summary>
        public void Run(EkBaseDavRequest request, IEkDavResponse response)
        {
            this.request = request;
            this.response = response;
            this.davInputStream = new EkDavInputStream(request);
            this.davOutputStream = new EkDavOutputStream(this);
            // This is the CodeBase of the assembly that called Run; the part up to and including
            // the last '/' is kept as its directory.
            string codeBase = Assembly.GetCallingAssembly().CodeBase;
            int last = codeBase.LastIndexOf('/');
            assemblyLocation = codeBase.Substring(0, last + 1);

            // These lines use Info, so with the logger's default Error level they are not written.
            FileLogger.WriteMessage(codeBase, LogLevel.Info);
            FileLogger.WriteMessage("----------------- Started: " +
                                    DateTime.UtcNow.ToShortDateString() + " " +
                                    DateTime.UtcNow.ToLongTimeString() +
                                    " -----------------", LogLevel.Info);
            FileLogger.WriteMessage(ToString(request), LogLevel.Info);
            byte[] bytes;
            try
            {
                processRequest(request, response).HandleRequest();
            }
            catch (EkDavProtocolException ex)
            {
                // A protocol exception sets only the status code and description; no body is
                // written here.
                FileLogger.WriteMessage(ex.code + " " + ex.description, LogLevel.Info);
                response.StatusCode = ex.code;
                response.StatusDescription = ex.description;
            }
            catch (Exception ex)
            {
                // The exception text becomes the 500 body. Any failure while setting it is
                // ignored, so the final Write below still runs.
                FileLogger.WriteMessage(ex.ToString(), LogLevel.Fatal);
                // If something goes wrong when processing a request we may still be able to
                // reply to the client. If headers were not already sent everything is still OK.            
                try
                {
                    response.StatusCode = 500;
                    response.StatusDescription = "Internal server error";
                    bytes = Encoding.UTF8.GetBytes(ex.ToString());
                    davOutputStream.writeResponse(bytes, 0, bytes.Length, false);
                }
                catch 
                {
                }
            }

            try
            {
                // RFC2616, section 4.3: "All 1xx (informational), 204 (no content), and
                // 304 (not modified) responses MUST NOT include a message-body."
                if (response.StatusCode == 204)
                {
                    response.Clear();
                    response.ContentLength = 0;
                    FileLogger.WriteMessage("Content-Length: 0", LogLevel.Info);                        
                }

                // This runs after success and after both kinds of failure; an error here is only
                // logged, and Run does not rethrow it.
                davOutputStream.Write();
            }
            catch (Exception ex)
            {
                FileLogger.WriteMessage(ex.ToString(), LogLevel.Fatal);
            }

            FileLogger.WriteMessage("----------------- Finished: " +
                                    DateTime.UtcNow.ToShortDateString() + " " +
                                    DateTime.UtcNow.ToLongTimeString() +
                                    " -----------------\r\n", LogLevel.Info);
        }

        /// <summary>
        /// Reads identity from the "ecm" cookie of HttpContext.Current; without that cookie the
        /// defaults (-1 and empty strings) are returned. The cookie goes through
        /// SecureCookie.Decode when it lacks a plain user_id value or when
        /// ek_EnableCookieEncryption is true. long.Parse and int.Parse throw if user_id or
        /// unique_id is missing or not numeric. UserName is never filled here.
        /// </summary>
        public static AuthenicateUserData GetAuthenicationInformation()
        {
            AuthenicateUserData authenicationInformation = new AuthenicateUserData();

            if (HttpContext.Current.Request.Cookies.Get(cookieName) != null)
            {
                HttpCookie cookie = HttpContext.Current.Request.Cookies.Get(cookieName);

                if (cookie["user_id"] == null || Jallavik.Cms.Common.EkFunctions.GetConfigBoolean("ek_EnableCookieEncryption", false))
                {
                    cookie = SecureCookie.Decode(cookie);
                }

                long _user_id = long.Parse(cookie["user_id"]);
                authenicationInformation.UserId = _user_id;
                string _site_id = cookie["site_id"];
                authenicationInformation.SiteId = _site_id;
                int _unique_id = int.Parse(cookie["unique_id"]);
                authenicationInformation.UniqueId = _unique_id;
            }

            return authenicationInformation;
        }
        /// <summary>
        /// Each subclass resolves a path, together with the user, login token, language, taxonomy
        /// and content ids, to a folder or resource item.
        /// </summary>
        public abstract IEkFolderPathItem GetFolderPathItem(string path, long userId, int loginToken, int languageId, long taxonomyId, long contentId); 
    }
}
