/*
 * Describes a product type as configuration data: the catalog entry class it creates (Product by
 * default), its attribute definitions, its default thumbnail settings and a subscription provider
 * name. The list properties hand out the live lists, so callers add to them in place, and their
 * setters swap in a new list reference.
 */
namespace Jallavik.Cms.Commerce
{
    using System;
    using System.Collections.Generic;
    using System.Xml.Serialization;
    using Jallavik.Cms.Common;
    using Newtonsoft.Json;
    using Jallavik.Cms.Exceptions;

    [Serializable]
    public class ProductTypeData : XmlConfigData
    {
        protected EkEnumeration.CatalogEntryType m_eType = EkEnumeration.CatalogEntryType.Product;
        public EkEnumeration.CatalogEntryType EntryClass
        {
            set { m_eType = value; }
            get { return m_eType; }
        }
        
        protected List<ProductTypeAttributeData> _attributeList = new List<ProductTypeAttributeData>();
        public List<ProductTypeAttributeData> Attributes
        {
            get { return _attributeList; }
            set { _attributeList = value; }
        }

        /// <summary>
        /// List of ThumbnailDefaultData for ProductType
        /// </summary>
        protected List<ThumbnailDefaultData> defaultThumbnailList = new List<ThumbnailDefaultData>();
        /// <summary>
        /// DefaultThumbnailData
        /// </summary>
        public List<ThumbnailDefaultData> DefaultThumbnails
        {
            get { return defaultThumbnailList; }
            set { defaultThumbnailList = value; }
        }

        protected string _subscriptionProvider = "";
        public string SubscriptionProvider
        {
            get { return _subscriptionProvider; }
            set { _subscriptionProvider = value; }
        }

        /// <summary>
        /// Stored in m_strCollectionTitle, a field from the XmlConfigData base. The setter rejects
        /// any value containing '&lt;' or '&gt;' with SpecialCharactersException, so "A&lt;B"
        /// throws while "A&amp;B" is kept, and a null value throws from IndexOfAny.
        /// </summary>
        public string Title
        {
            get { return m_strCollectionTitle; }
            set
            {
                if (value.IndexOfAny(new char[] { '>', '<' }) > -1)
                {
                    throw new Jallavik.Cms.Exceptions.SpecialCharactersException();
                }
                else
                {
                    m_strCollectionTitle = value;
                }
            }
        }
    }
}
