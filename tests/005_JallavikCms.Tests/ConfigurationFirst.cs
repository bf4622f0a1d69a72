using System;
using System.Reflection;
using System.Runtime.CompilerServices;
using Jallavik.Cms.BusinessObjects.Tests;
using Jallavik.Cms.Notifications.Provider;
using Xunit.Sdk;

[assembly: ConfigurationFirst]

namespace Jallavik.Cms.BusinessObjects.Tests
{
    /// <summary>
    /// Before each test, in whatever order and on whatever thread the tests run: under Mono 6.8,
    /// once a test touches System.Web's HttpRuntime (HttpUtility, a rendered control, the licence
    /// check), ConfigurationManager returns none of App.config's sections any more. So what the
    /// jobs keep of the configuration is read first: ObjectFactory's container, the notification
    /// agents, the aliases' connection string and site path. The static constructor reads them,
    /// once, on the thread whose test comes first; xunit makes the attribute before it calls Before.
    /// </summary>
    [AttributeUsage(AttributeTargets.Assembly)]
    public sealed class ConfigurationFirstAttribute : BeforeAfterTestAttribute
    {
        static ConfigurationFirstAttribute()
        {
            foreach (Type type in new[] { typeof(ObjectFactory), typeof(NotificationAgentManager), typeof(Jallavik.Cms.Settings.UrlAliasing.Utilities) })
            {
                try
                {
                    RuntimeHelpers.RunClassConstructor(type.TypeHandle);
                }
                catch (TypeInitializationException)
                {
                    // A type that cannot read its configuration fails the tests that use it, with its own message.
                }
            }
        }

        public override void Before(MethodInfo methodUnderTest)
        {
        }
    }
}
