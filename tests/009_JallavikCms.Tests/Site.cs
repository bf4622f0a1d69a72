using System;
using System.IO;
using System.Linq;
using System.Xml.Linq;
using Jallavik.Cms.Common;
using Microsoft.Practices.Unity;

namespace Jallavik.Cms.Community.Tests
{
    /// <summary>
    /// ObjectFactory's container with what the site's Web.config (029) registers for 009 in its
    /// BusinessObjects container, and a request of the tests in place of the site's, which reads the
    /// HTTP request and SQL Server. The request has no connection string and the site no licence key,
    /// so nothing reaches a database and every licensed community feature stays locked.
    /// </summary>
    internal static class Site
    {
        internal static readonly XElement[] Registrations;

        static Site()
        {
            string webConfig = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../../029_JallavikCmsUXSiteWeb/Web.config"));
            Registrations = XDocument.Load(webConfig).Descendants().Where(e => e.Name.LocalName == "container" && (string)e.Attribute("name") == "BusinessObjects")
                .Elements().Where(e => e.Name.LocalName == "register" && ((string)e.Attribute("mapTo")).EndsWith(", Jallavik.Cms.Community")).ToArray();
            IUnityContainer container = ObjectFactory.Container.UnityContainer;
            container.RegisterType<IRequestInfoProvider, TestRequestInfoProvider>();
            foreach (XElement register in Registrations)
            {
                container.RegisterType(Type.GetType((string)register.Attribute("type"), true), Type.GetType((string)register.Attribute("mapTo"), true));
            }
        }

        /// <summary>A request of the signed-in user (0: an anonymous visitor).</summary>
        internal static EkRequestInformation Request(long userId)
        {
            return new EkRequestInformation { ContentLanguage = 1033, UserCulture = 1033, UserId = userId, CallerId = userId };
        }
    }

    public class TestRequestInfoProvider : IRequestInfoProvider
    {
        public EkRequestInformation GetRequestInformation()
        {
            return Site.Request(7);
        }
    }
}
