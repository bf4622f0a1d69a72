using Microsoft.Practices.EnterpriseLibrary.Common.Configuration;
using Microsoft.Practices.EnterpriseLibrary.PolicyInjection.Configuration;
using Microsoft.Practices.Unity;
using Microsoft.Practices.Unity.InterceptionExtension;

namespace Jallavik.FileSync.Common
{
  public static class UnityContainerHelper
  {
    /// <summary>
    /// Create the unity container and handle the configuration needed.
    /// This keeps dependency C# unique to the Jallavik project
    /// </summary>
    public static UnityContainer CreateUnityContainer()
    {
      UnityContainer container = new UnityContainer();

      // Interception must be registered before the policy injection settings are applied, because
      // ConfigureContainer sets up interceptors that need the extension.
      container.AddNewExtension<Interception>();
      // Reads the policy injection settings from the application's default configuration source.
      IConfigurationSource policyInjectionConfigurationSource = ConfigurationSourceFactory.Create();
      PolicyInjectionSettings.ConfigureContainer(container, policyInjectionConfigurationSource);
      return container;
    }
  }
}
