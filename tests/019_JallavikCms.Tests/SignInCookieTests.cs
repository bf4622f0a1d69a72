using System.IO;
using System.Runtime.Remoting.Messaging;
using System.Runtime.Remoting.Proxies;
using System.Web;
using System.Web.Hosting;
using System.Web.SessionState;
using Jallavik.Cms.Common;
using Jallavik.Cms.User;
using Microsoft.Practices.Unity;
using Xunit;

namespace Jallavik.Cms.Tests
{
    public class SignInCookieTests
    {
        private static readonly System.Lazy<SignInProbe> Site = new System.Lazy<SignInProbe>(() => SiteDomain.Start<SignInProbe>());

        /// <summary>
        /// A visitor with a fresh session whose ecm cookie names user 5: the request is user 5's
        /// with the sign-in number that user 5's sign-in stored (7), and stays anonymous with
        /// another number.
        /// </summary>
        [Fact]
        public void AFreshSessionTakesTheCookiesUserOnlyWithTheStoredSignInNumber()
        {
            Assert.Equal(new long[] { 5, 5 }, Site.Value.User(7));
            Assert.Equal(new long[] { 0, 0 }, Site.Value.User(8));
        }

        public class SignInProbe : SiteProbe
        {
            /// <summary>The request's user id and the one its session keeps, for a cookie naming user 5 with the sign-in number given.</summary>
            public long[] User(int signInNumber)
            {
                ObjectFactory.Container.UnityContainer.RegisterInstance<IUser>((IUser)new StoredUsers().GetTransparentProxy());
                string cookie = "ecm=user_id=5&unique_id=" + signInNumber + "&site_id=/," + signInNumber + "&new_site=/&dm=www.example.com";
                var context = new HttpContext(new CookieRequest(cookie));
                SessionStateUtility.AddHttpSessionStateToContext(context, new HttpSessionStateContainer("s", new SessionStateItemCollection(), new HttpStaticObjectsCollection(), 20, true, HttpCookieMode.UseCookies, SessionStateMode.InProc, false));
                context.Session["EkRequestInformation"] = new EkRequestInformation { SitePath = "/", ApplicationPath = "/WorkArea/" };
                HttpContext.Current = context;
                try
                {
                    EkRequestInformation info = ObjectFactory.GetRequestInfoProvider().GetRequestInformation();
                    return new[] { info.UserId, System.Convert.ToInt64(context.Session["ekuserid"]) };
                }
                finally
                {
                    HttpContext.Current = null;
                }
            }
        }

        /// <summary>The site's users in place of SQL Server: user 5, whose sign-in stored the number 7 and no token.</summary>
        private class StoredUsers : RealProxy
        {
            private object requestInformation;

            public StoredUsers() : base(typeof(IUser))
            {
            }

            public override IMessage Invoke(IMessage msg)
            {
                var call = (IMethodCallMessage)msg;
                object value = null;
                if (call.MethodName == "set_RequestInformation")
                {
                    requestInformation = call.InArgs[0];
                }
                else if (call.MethodName == "get_RequestInformation")
                {
                    value = requestInformation;
                }
                else if (call.MethodName == "GetItem" && call.InArgs.Length == 1 && (long)call.InArgs[0] == 5)
                {
                    value = new UserData { Id = 5, LoginIdentification = "7" };
                }
                return new ReturnMessage(value, null, 0, call.LogicalCallContext, call);
            }
        }

        /// <summary>A request of the site's home page at www.example.com, with the cookie header given.</summary>
        private class CookieRequest : SimpleWorkerRequest
        {
            private readonly string cookie;

            public CookieRequest(string cookie) : base("default.aspx", string.Empty, new StringWriter())
            {
                this.cookie = cookie;
            }

            public override string GetServerName()
            {
                return "www.example.com";
            }

            public override string GetKnownRequestHeader(int index)
            {
                return index == HeaderCookie ? cookie : index == HeaderHost ? "www.example.com" : base.GetKnownRequestHeader(index);
            }
        }
    }
}
