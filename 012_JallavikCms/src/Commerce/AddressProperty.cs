using Jallavik.Cms;
using System;
using System.Runtime.Serialization;
using System.Xml.Serialization;

namespace Jallavik.Cms.Commerce
{
    //---------------------------------------------------------------------------
    // AddressProperty
    //---------------------------------------------------------------------------



    #region AddressProperty Enum

    
    public enum AddressProperty
    {
        /// <summary>
        /// Members carry EnumMember so the names travel in WCF data contracts, as
        /// Criteria&lt;AddressProperty&gt; is a known type of the address service.
        /// </summary>
        [EnumMember]
        Id,
        [EnumMember]
        CustomerId,
        [EnumMember]
        Name,
        [EnumMember]
        Company,
        [EnumMember]
        City,
        [EnumMember]
        RegionId,
        [EnumMember]
        PostalCode,
        [EnumMember]
        CountryId,
        [EnumMember]
        Validated,
        [EnumMember]
        IsCommercial
    }

    #endregion
}
