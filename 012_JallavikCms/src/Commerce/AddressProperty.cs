/*
 * Lists the fields of an address, including the country and region columns read with it, as enum
 * values. These values act as the property keys of Criteria<AddressProperty> when address lists
 * are filtered or sorted.
 */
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
        /// Values follow declaration order, from Id = 0 to Phone = 19, so inserting a member in the
        /// middle shifts the value of every later one.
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
        IsCommercial,
        /// <summary>
        /// The names the commerce data layer (Jallavik.Cms.Commerce) uses: the aliases name the members above, the others are columns of its own.
        /// </summary>
        [EnumMember] AddressLine1,
        [EnumMember] AddressLine2,
        [EnumMember] CountryName,
        [EnumMember] ShortIsoCode,
        [EnumMember] LongIsoCode,
        [EnumMember] CountryEnabled,
        [EnumMember] RegionName,
        [EnumMember] AlphaCode,
        [EnumMember] RegionEnabled,
        [EnumMember] Phone,
        /// <summary>
        /// This alias shares the value 8 with Validated, so comparisons treat the two as one, and
        /// converting 8 back to a name may give either.
        /// </summary>
        IsValidated = Validated
    }

    #endregion
}
