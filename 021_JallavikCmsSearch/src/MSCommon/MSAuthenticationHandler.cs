namespace Jallavik.Cms.Search.MSCommon
{
    using System;
    using System.Net;
    using System.ServiceModel.Channels;
    using System.Web;
    using Jallavik.Cms.Search.Proxies.QueryService;

    /// <summary>
    /// An authentication handler that attaches an authentication cookie to outgoing query service
    /// requests based on the permission of the query.
    /// </summary>
    internal class MSAuthenticationHandler : IAuthenticationHandler
    {
        /// <summary>
        /// The proxy channel to this service.
        /// </summary>
        protected IQueryServiceChannel queryService;

        /// <summary>
        /// Initializes a new instance of the <see cref="MSAuthenticationHandler"/> class.
        /// </summary>
        /// <param name="queryService">The proxy channel to this service.</param>
        public MSAuthenticationHandler(IQueryServiceChannel queryService)
        {
            this.queryService = queryService;
        }

        /// <summary>
        /// Handles query expression tree permissions.
        /// </summary>
        /// <param name="permission">The permission to handle.</param>
        public virtual void Handle(Permission permission)
        {
            permission.Authenticate(this);
        }

        /// <summary>
        /// Handles a manual user permission.
        /// </summary>
        /// <param name="permission">The permission to handle.</param>
        public virtual void Handle(ManualUserPermission permission)
        {
            // create authentication cookie
            Cookie cookie = new Cookie();

            cookie.Expires = DateTime.UtcNow.AddDays(1);

            cookie.Name = "ecm";

            cookie.Secure = false;

            cookie.Value = permission.UserId.ToString();

            HttpRequestMessageProperty property = new HttpRequestMessageProperty();
            property.Headers[HttpRequestHeader.Cookie] = cookie.ToString();

            System.ServiceModel.OperationContext.Current.OutgoingMessageProperties[HttpRequestMessageProperty.Name] = property;
        }

        /// <summary>
        /// Handles a current user permission.
        /// </summary>
        /// <param name="permission">The permission to handle.</param>
        public virtual void Handle(CurrentUserPermission permission)
        {
            Cookie userCookie = new Cookie();

            if (System.Web.HttpContext.Current != null)
            {
                HttpCookie hc = System.Web.HttpContext.Current.Request.Cookies.Get("ecm");

                if (hc != null)
                {
                    if (hc["user_id"] == null || Jallavik.Cms.Common.EkFunctions.GetConfigBoolean("ek_EnableCookieEncryption", false))
                    {
                        hc = Jallavik.Cms.CookieEncryption.SecureCookie.Decode(hc);
                    }

                    userCookie = this.CreateAuthenticationCookie(long.Parse(hc.Values["user_id"]), hc.Expires, hc.Name, hc.Secure);
                }
            }

            var property = new HttpRequestMessageProperty();
            property.Headers.Add(HttpRequestHeader.Cookie, userCookie.ToString());

            System.ServiceModel.OperationContext.Current.OutgoingMessageProperties[HttpRequestMessageProperty.Name] = property;
        }

        /// <summary>
        /// Handles an administrator permission.
        /// </summary>
        /// <param name="permission">The permission to handle.</param>
        public virtual void Handle(AdministratorPermission permission)
        {
            Cookie adminCookie = new Cookie();

            if (System.Web.HttpContext.Current != null)
            {
                HttpCookie hc = System.Web.HttpContext.Current.Request.Cookies.Get("ecm");
                
                if (hc != null)
                {
                    if (hc["user_id"] == null)
                    {
                        hc = Jallavik.Cms.CookieEncryption.SecureCookie.Decode(hc);
                    }

                    adminCookie = this.CreateAuthenticationCookie(1, hc.Expires, hc.Name, hc.Secure);
                }
            }

            HttpRequestMessageProperty property = new HttpRequestMessageProperty();
            property.Headers.Add(HttpRequestHeader.Cookie, adminCookie.ToString());

            System.ServiceModel.OperationContext.Current.OutgoingMessageProperties[HttpRequestMessageProperty.Name] = property;
        }

        /// <summary>
        /// Creates an authentication cookie from the specified parameters.
        /// </summary>
        /// <param name="userId">The id of the user.</param>
        /// <param name="expires">The cookie expiration date.</param>
        /// <param name="name">The name of the cookie.</param>
        /// <param name="secure">A value indicating whether this is a secured cookie.</param>
        /// <returns>A new authentication cookie based on the specified parameters.</returns>
        protected virtual Cookie CreateAuthenticationCookie(long userId, DateTime expires, string name, bool secure)
        {
            Cookie cookie = new Cookie()
            {
                Expires = expires,
                Name = name,
                Secure = secure,
                Value = userId.ToString()
            };

            return cookie;
        }
    }
}
