/*
 * A client for the search query service that wraps the generated proxy and also acts as its own
 * authentication handler. Create configures the proxy with an endpoint and Windows/NTLM
 * credentials. The Handle overloads then set the "ecm" cookie that identifies the user.
 * KeywordQuery and FullTextQuery attach that cookie as an HTTP Cookie header on one outgoing call
 * each, inside an OperationContextScope. The cookie value is a user id, taken from a given
 * permission, from the current web request's "ecm" cookie, or fixed to 1 for administrator calls.
 */
using System;
using System.Net;
using System.Security.Principal;

using System.ServiceModel;
using System.ServiceModel.Channels;
using Jallavik.Cms.Search.Proxies.QueryService;

using Jallavik.Cms.CookieEncryption;
using Jallavik.Cms.Search.Contracts;

namespace Jallavik.Cms.Search.MSCommon
{
    class QueryServiceClient : IQueryServiceClient, IQueryService, IAuthenticationHandler
    {
        /// <summary>
        /// The cookie is null until a Handle overload runs. Once set, it is sent with every later
        /// query made through this instance.
        /// </summary>
        Jallavik.Cms.Search.Proxies.QueryService.QueryServiceClient service;
        Cookie authenticationCookie;

        #region IQueryService

        /// <summary>
        /// Private, so instances come only from Create, which sets the address and credentials.
        /// </summary>
        private QueryServiceClient()
        {
            service = new Jallavik.Cms.Search.Proxies.QueryService.QueryServiceClient();
            authenticationCookie = null;
        }

        /// <summary>
        /// Also closes the proxy on finalization when it is still open. Close skips proxies in any
        /// other state.
        /// </summary>
        ~QueryServiceClient()
        {
            Close();
        }

        public void Close()
        {
            if (service.State == CommunicationState.Opened)
            {
                service.Close();
            }

            return;
        }
        public static QueryServiceClient Create(string username, string password, string domain, string endpointUri)
        {
            var service = new QueryServiceClient();

            // The endpoint comes from the given URI rather than from configuration. Credentials
            // are set on this one proxy only.
            service.service.Endpoint.Address = new EndpointAddress(endpointUri);

            service.service.ClientCredentials.Windows.AllowedImpersonationLevel = TokenImpersonationLevel.Impersonation;
            service.service.ClientCredentials.Windows.AllowNtlm = true;
            service.service.ClientCredentials.Windows.ClientCredential.UserName = username;
            service.service.ClientCredentials.Windows.ClientCredential.Password = password;
            service.service.ClientCredentials.Windows.ClientCredential.Domain = domain;

            return service;
        }

        /// <summary>
        /// The Cookie header is put on an HttpRequestMessageProperty that is attached only within
        /// this scope, so it goes with this single call. A cookie named "ecm" with value "42" is
        /// sent as "ecm=42".
        /// </summary>
        public KeywordQueryResponse KeywordQuery(KeywordQueryRequest request)
        {
            KeywordQueryResponse response;

            var requestProperty = new HttpRequestMessageProperty();
            if (authenticationCookie != null)
            {
                requestProperty.Headers.Add(HttpRequestHeader.Cookie, authenticationCookie.ToString());
            }
            using (OperationContextScope operationScope = new OperationContextScope(service.InnerChannel))
            {
                OperationContext.Current.OutgoingMessageProperties[HttpRequestMessageProperty.Name] = requestProperty;
                
                response = service.KeywordQuery(request);
            }

            return response;
        }

        public FullTextQueryResponse FullTextQuery(FullTextQueryRequest request)
        {
            FullTextQueryResponse response;

            // Same header handling as KeywordQuery, applied to the full-text call.
            var requestProperty = new HttpRequestMessageProperty();
            if (authenticationCookie != null)
            {
                requestProperty.Headers.Add(HttpRequestHeader.Cookie, authenticationCookie.ToString());
            }
            using (OperationContextScope operationScope = new OperationContextScope(service.InnerChannel))
            {
                OperationContext.Current.OutgoingMessageProperties[HttpRequestMessageProperty.Name] = requestProperty;

                response = service.FullTextQuery(request);
            }
            
            return response;
        }

        #endregion IQueryService

        #region IAuthenticationHandler

        /// <summary>
        /// Gives this object to the permission's Authenticate method. The typed overloads below are
        /// where the cookie is actually set.
        /// </summary>
        public void Handle(Permission permission)
        {
            permission.Authenticate(this);

            return;
        }
        /// <summary>
        /// Builds the cookie directly from the permission's user id, named "ecm" and expiring one
        /// day from the current UTC time.
        /// </summary>
        public void Handle(ManualUserPermission permission)
        {
            authenticationCookie = new Cookie();
            authenticationCookie.Expires = DateTime.UtcNow.AddDays(1);
            authenticationCookie.Name = "ecm";
            authenticationCookie.Secure = false;
            authenticationCookie.Value = permission.UserId.ToString();
            return;
        }
        public void Handle(CurrentUserPermission permission)
        {
            // Without an HTTP context or an incoming "ecm" cookie, this stays a Cookie with no
            // name or value. It is non-null, so the query methods still attach it.
            authenticationCookie = new Cookie();

            if (System.Web.HttpContext.Current != null)
            {
                var cookie = System.Web.HttpContext.Current.Request.Cookies.Get("ecm");
                if(cookie != null)
                {
                    // The incoming cookie is decoded first when it has no readable user_id value,
                    // or when the ek_EnableCookieEncryption setting is on. When neither holds, the
                    // plain value is used as is.
                    if (cookie["user_id"] == null || Jallavik.Cms.Common.EkFunctions.GetConfigBoolean("ek_EnableCookieEncryption", false))
                    {
                        cookie = SecureCookie.Decode(cookie);
                    }
                    // long.Parse throws when user_id is missing or not numeric after decoding.
                    // Expiry, name and Secure are copied from the incoming cookie.
                    authenticationCookie = CreateAuthenticationCookie(
                        long.Parse(cookie.Values["user_id"]),
                        cookie.Expires,
                        cookie.Name,
                        cookie.Secure
                    );
                }
            }

            return;
        }
        // This will use the Administrator's ID = 1
        public void Handle(AdministratorPermission permission)
        {
            // An incoming "ecm" cookie is required here as well, or the cookie stays empty. Only
            // its expiry, name and Secure flag are reused.
            authenticationCookie = new Cookie();

            if (System.Web.HttpContext.Current != null)
            {
                var cookie = System.Web.HttpContext.Current.Request.Cookies.Get("ecm");
                if(cookie != null)
                {
                    // Unlike the current-user path, decoding depends only on user_id being absent,
                    // and the encryption setting is not consulted.
                    if (cookie["user_id"] == null)
                    {
                        cookie = SecureCookie.Decode(cookie);
                    }
                    authenticationCookie = CreateAuthenticationCookie(1L,
                        cookie.Expires,
                        cookie.Name,
                        cookie.Secure
                    );
                }
            }

            return;
        }

        /// <summary>
        /// Copies the incoming cookie's metadata and sets the value to the decimal user id, so
        /// userId 1 gives Value "1".
        /// </summary>
        Cookie CreateAuthenticationCookie(long userId, DateTime expires, string name, bool secure)
        {
            return new Cookie()
            {
                Expires = expires,
                Name = name,
                Secure = secure,
                Value = userId.ToString()
            };
        }

        #endregion
    }
}
