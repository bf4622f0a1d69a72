/*
 * Maps the public certificate list of the jallavik.serviceModel section. Each element pairs a
 * required key with an optional base64 certificate value. EndPointUtil.GetIdentity(siteName) finds
 * an element by key and decodes its value.
 */
using System;
using System.Configuration;


namespace Jallavik.FileSync.Common.Sync
{
    public class PublicCertificateElement : ConfigurationElement
    {
        [ConfigurationProperty("key", IsRequired = true)]
        public String Key
        {
            get
            {
                return ((String)(base["key"]));
            }
            set
            {
                base["key"] = value;
            }
        }

        [ConfigurationProperty("encodedValue", IsRequired = false)]
        public string EncodedValue
        {
            get
            {
                return ((string)(base["encodedValue"]));
            }
            set
            {
                base["encodedValue"] = value;
            }
        }
    }

    public class PublicCertificateCollection : ConfigurationElementCollection
    {
        public PublicCertificateElement this[int index]
        {
            get
            {
                return base.BaseGet(index) as PublicCertificateElement;
            }
            // Setting by index replaces whatever element already sits at that index.
            set
            {
                if (base.BaseGet(index) != null)
                {
                    base.BaseRemoveAt(index);
                }
                base.BaseAdd(index, value);
            }
        }

        /// <summary>
        /// Inserts at the index without first removing an element already there, unlike the indexer
        /// setter.
        /// </summary>
        public void AddNewKey(Int32 index, PublicCertificateElement value)
        {

            base.BaseAdd(index, value);
        }

        /// <summary>
        /// Removes by key value, which is the Key attribute that GetElementKey returns.
        /// </summary>
        public void RemoveKey(Object key)
        {
            base.BaseRemove(key);
        }

        protected override ConfigurationElement CreateNewElement()
        {
            return new PublicCertificateElement();
        }

        protected override Object GetElementKey(ConfigurationElement element)
        {
            return ((PublicCertificateElement)element).Key;
        }

        /// <summary>
        /// A case-insensitive linear scan: the first match wins, and null means no element has that
        /// key.
        /// </summary>
        public PublicCertificateElement GetElementByKey(String certificateName)
        {
            foreach (PublicCertificateElement element in this)
            {
                if (String.Equals(certificateName, element.Key, StringComparison.InvariantCultureIgnoreCase))
                {
                    return element;
                }
            }
            return null;

        }
    }
}
