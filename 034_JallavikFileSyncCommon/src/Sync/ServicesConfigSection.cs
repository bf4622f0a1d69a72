/*
 * Describes one configured service with a required name and optional server and client certificate
 * settings, and turns those settings into loaded X509 certificates. When integrated security is
 * enabled, each configured certificate name is cut at its last underscore and given the suffix
 * "server" or "client" before it is loaded. Otherwise the server name is loaded through
 * CertificateHelper as given, and each client name is resolved with PathHelper and opened with an
 * empty password. ServiceCollection holds these elements, keyed by name, and offers a
 * case-insensitive lookup.
 */
namespace Jallavik.FileSync.Common.Sync
{
    using System;
    using System.Collections.Generic;
    using System.Configuration;
    using System.Security.Cryptography.X509Certificates;

    [Serializable]
    public class ServiceElement : ConfigurationElement
    {
        #region Properties
        [ConfigurationProperty("name", IsRequired = true)]
        public string Name
        {
            get { return (string)this["name"]; }
            set { this["name"] = value; }
        }

        [ConfigurationProperty("serverCertificate", IsRequired = false)]
        public string ServerCertificate
        {
            get 
            {
                return (string)this["serverCertificate"];
            }
            set { this["serverCertificate"] = value; }
        }

        [ConfigurationProperty("clientCertificates", IsRequired = false)]
        public string ClientCertificates
        {
            get
            {
                return (string)this["clientCertificates"];
            }
            set { this["clientCertificates"] = value; }
        }
        #endregion

        #region Public methods
        public X509Certificate2 GetServerCertificate()
        {
            // The prefix keeps everything before the last underscore and drops the underscore
            // itself, so "site_a" loads "siteserver". A name with no underscore makes Substring
            // throw ArgumentOutOfRangeException.
            if (FileSyncUtils.IsIntegratedSecurityEnabled())
            {
                return CertificateHelper.LoadFromFile(ServerCertificate.Substring(0, ServerCertificate.LastIndexOf("_")) + "server");
            }
            else
            {
                return CertificateHelper.LoadFromFile(ServerCertificate);
            }
        }

        /// <summary>
        /// Runs lazily as an iterator. Nothing is split or loaded, and the integrated-security
        /// setting is not read, until the caller enumerates. The setting is then read again for
        /// each name as its certificate is reached.
        /// </summary>
        public IEnumerable<X509Certificate2> GetClientCertificates()
        {
            string[] clCertNames = ClientCertificates.Split(',');

            for(int i = 0; i < clCertNames.Length; i++)
            {
                string clCertName = clCertNames[i];
                string trimmedCertName = clCertName.Trim();
                if (string.IsNullOrEmpty(trimmedCertName))
                {
                    continue; // skipping in case of extra commas (eg. ,)
                }

                if(FileSyncUtils.IsIntegratedSecurityEnabled())
                {
                    // Same cut as for the server name, so "web_1" becomes "webclient".
                    yield return CertificateHelper.LoadFromFile(trimmedCertName.Substring(0, trimmedCertName.LastIndexOf("_")) + "client");
                }
                else
                {
                    trimmedCertName = PathHelper.LocateServerPath(trimmedCertName);
                    yield return new X509Certificate2(trimmedCertName, string.Empty);
                }
            }
        }
        #endregion
    }

    [Serializable]
    public class ServiceCollection : ConfigurationElementCollection
    {
        /// <summary>
        /// The setter replaces any element already at the index by removing it and inserting the
        /// new one at the same position.
        /// </summary>
        public ServiceElement this[int index]
        {
            get
            {
                return BaseGet(index) as ServiceElement;
            }
            set
            {
                if (BaseGet(index) != null)
                    BaseRemoveAt(index);
                BaseAdd(index, value);
            }
        }

        protected override ConfigurationElement CreateNewElement()
        {
            return new ServiceElement();
        }

        protected override Object GetElementKey(ConfigurationElement element)
        {
            // The element name is the collection key, so elements are told apart by name.
            return ((ServiceElement)element).Name;
        }

        /// <summary>
        /// Scans in collection order ignoring case and returns the first match, or null when
        /// nothing matches.
        /// </summary>
        public ServiceElement GetElementByKey(string serviceName)
        {
            foreach (ServiceElement service in this)
            {
                if (string.Equals(serviceName, service.Name, StringComparison.InvariantCultureIgnoreCase))
                    return service;
            }
            return null;
        }
    }
}
