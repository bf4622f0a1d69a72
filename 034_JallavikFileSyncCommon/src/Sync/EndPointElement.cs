/*
 * Maps endpoint configuration entries and a collection that finds them by contract, ignoring case.
 * Each entry is keyed by its required contract name and has an optional client certificate
 * attribute. The collection is exposed through Section.EndPoints.
 */
using System;
using System.Configuration;
using System.Configuration.Provider;
using System.Web;
using System.Security.Cryptography.X509Certificates;



namespace Jallavik.FileSync.Common.Sync
{
    [Serializable]
    public class EndPointElement : ConfigurationElement
    {
        [ConfigurationProperty("contract", IsRequired = true)]
        public String Contract
        {
            get
            {
                return ((String)(base["contract"]));
            }
            set
            {
                base["contract"] = value;
            }
        }
        [ConfigurationProperty("clientCertificate", IsRequired = false)]
        public string ClientCertificate
        {
            get
            {
                return ((string)(base["clientCertificate"]));
            }
            set
            {
                base["clientCertificate"] = value;
            }
        }
        /// <summary>
        /// Loads from a file named by the key argument; the stored ClientCertificate attribute is
        /// not read here.
        /// </summary>
        public X509Certificate2 GetClientCertificate(string key)
        {
            return CertificateHelper.LoadFromFile(key);
        }
    }

    [Serializable]
    public class EndPointCollection : ConfigurationElementCollection
    {
        public EndPointElement this[int index]
        {
            get
            {
                return base.BaseGet(index) as EndPointElement;
            }
            // Any element already at the index is removed before the new one is inserted there.
            set
            {
                if (base.BaseGet(index) != null)
                {
                    base.BaseRemoveAt(index);
                }
                base.BaseAdd(index, value);
            }
        }

        protected override ConfigurationElement CreateNewElement()
        {
            return new EndPointElement();
        }

        /// <summary>
        /// The contract name is the element's key within the collection.
        /// </summary>
        protected override Object GetElementKey(ConfigurationElement element)
        {
            return ((EndPointElement)element).Contract;
        }

        /// <summary>
        /// A linear scan that ignores case under the invariant culture. It returns the first match,
        /// or null when nothing matches.
        /// </summary>
        public EndPointElement GetElementByKey(String contractName)
        {
            foreach (EndPointElement element in this)
            {
                if (String.Equals(contractName, element.Contract, StringComparison.InvariantCultureIgnoreCase))
                {
                    return element;
                }
            }
            return null;
        }
    }
}
