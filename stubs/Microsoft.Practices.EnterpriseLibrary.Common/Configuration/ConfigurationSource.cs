// Stand-in for Microsoft.Practices.EnterpriseLibrary.Common (Enterprise Library): the configuration
// source of the application.

namespace Microsoft.Practices.EnterpriseLibrary.Common.Configuration
{
    /// <summary>Where Enterprise Library blocks read their configuration sections.</summary>
    public interface IConfigurationSource
    {
    }

    /// <summary>The application's own configuration file.</summary>
    public class SystemConfigurationSource : IConfigurationSource
    {
    }

    /// <summary>Makes the configuration source the application uses.</summary>
    public static class ConfigurationSourceFactory
    {
        public static IConfigurationSource Create()
        {
            return new SystemConfigurationSource();
        }
    }
}
