using System;
using System.Configuration;

namespace Jallavik.WindowsServices.Common
{
    /// <summary>
    /// Facts about the machine and role the sync service runs on, from the application settings
    /// ("HostName", "WorkerRoleAvailable", "IISConfigEndpoint", "CertificatePrefix").
    /// </summary>
    public static class ServiceConfiguration
    {
        /// <summary>The name this server goes by: the "HostName" setting, else the machine name.</summary>
        public static string GetHostName()
        {
            string hostName = ConfigurationManager.AppSettings["HostName"];
            return string.IsNullOrEmpty(hostName) ? Environment.MachineName : hostName;
        }

        /// <summary>True when the service runs as a cloud worker role ("WorkerRoleAvailable" setting).</summary>
        public static bool IsWorkerRoleAvailable
        {
            get
            {
                bool available;
                return bool.TryParse(ConfigurationManager.AppSettings["WorkerRoleAvailable"], out available) && available;
            }
        }

        /// <summary>The address of the hosted web-site configuration service of a worker role.</summary>
        public static string GetIISConfigEndpoint()
        {
            return ConfigurationManager.AppSettings["IISConfigEndpoint"] ?? string.Empty;
        }

        /// <summary>The name that stands for this host in certificate names ("CertificatePrefix", else the host name).</summary>
        public static string GetCertificatePrefix()
        {
            string prefix = ConfigurationManager.AppSettings["CertificatePrefix"];
            return string.IsNullOrEmpty(prefix) ? GetHostName() : prefix;
        }
    }
}
