// Stand-in for Enterprise Library Policy Injection (Microsoft.Practices.EnterpriseLibrary.PolicyInjection):
// the member the project's code calls. It makes sure the container has the interception extension;
// as the interception stand-in wraps no objects, no policies are applied to calls.
using System;
using Microsoft.Practices.EnterpriseLibrary.Common.Configuration;
using Microsoft.Practices.Unity;
using Microsoft.Practices.Unity.InterceptionExtension;

namespace Microsoft.Practices.EnterpriseLibrary.PolicyInjection.Configuration
{
    /// <summary>The settings of the "policyInjection" section.</summary>
    public static class PolicyInjectionSettings
    {
        /// <summary>Adds the interception extension when the container lacks it.</summary>
        public static void ConfigureContainer(IUnityContainer container, IConfigurationSource configurationSource)
        {
            if (container == null) throw new ArgumentNullException("container");
            if (container.Configure(typeof(Interception)) == null)
            {
                container.AddExtension(new Interception());
            }
        }
    }
}
