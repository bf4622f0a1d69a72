using System.Collections.Generic;
using System.Configuration;

namespace Jallavik.FileSync.Common.DataConfiguration
{
    /// <summary>Reads the CMS sites of this machine and their connection strings (ReadCMSConfigInfo).</summary>
    public interface IReadCMSConfigInfo
    {
        List<SiteInformation> GetCmsSites();

        List<ConnectionStringSettings> GetCMSConnectionStrings();
    }

    /// <summary>Reads the web sites and applications IIS holds (ReadIISInfo).</summary>
    public interface IReadIISInfo
    {
        List<SiteInformation> GetWebDirs();
    }

    /// <summary>Writes the sites' connection strings and settings into the service's configuration (ConfigurationHandler).</summary>
    public interface IConfigurationHandler
    {
        SiteDbSettingsCollection SaveConfigSection();

        List<ConnectionStringSettings> GetDbConfigInfo();

        SiteDbConfigurationList GetSiteConfigInfo();
    }
}
