/*
 * Defines catalog products and their variants on top of EntryData. A product is created with entry
 * type Product and a language ID, which is 1033 when none is given, and it carries a variant list.
 */
using Jallavik.Cms.Common;
using System;
using System.Collections.Generic;

namespace Jallavik.Cms.Commerce
{
    [Serializable]
    public class ProductData : EntryData
    {
        public ProductData():this(1033)
        {}

        List<ProductVariantData> _variantList = new List<ProductVariantData>();
        public ProductData(int languageId):
            base(languageId, EkEnumeration.CatalogEntryType.Product)
        {
        }
        public List<ProductVariantData> Variants 
		{
			get { return _variantList; }
			set { _variantList = value; }
		}
    }

    [Serializable]
    public class ProductVariantData : EntryData
    {
        public ProductVariantData() : base()
        {
        }
        /// <summary>
        /// Sets the inherited Id after the base constructor has run.
        /// </summary>
        public ProductVariantData(long entryId): base()
        {
            Id = entryId;
        }
    }
}
