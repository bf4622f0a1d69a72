using Jallavik.Cms;
using System;
using System.Runtime.Serialization;
using System.Xml.Serialization;

namespace Jallavik.Cms.Commerce
{

    //---------------------------------------------------------------------------
    // CouponEntryProperty
    //---------------------------------------------------------------------------

	#region CouponEntryProperty Enum
	/// <summary>
	/// Represents the <see cref="CouponEntryProperty"/>.
	/// </summary>
	/// <remarks>
	/// <para>This <c>enum</c> defines a set of the features available for a <see cref="CouponEntry"/> instance.</para>
	/// </remarks>
	[Serializable()]
    public enum CouponEntryProperty
    {
        /// <summary>
        /// These names pick the coupon application field to filter or sort by; members are numbered
        /// by position from zero, so append new ones at the end.
        /// </summary>
        ObjectId,
        ObjectType,
        CouponId,
        Title,
        Path,
        IsIncluded
    }
	#endregion

    //---------------------------------------------------------------------------
    // CouponProperty
    //---------------------------------------------------------------------------

	#region CouponProperty Enum
	/// <summary>
	/// Represents the <see cref="CouponProperty"/>.
	/// </summary>
	/// <remarks>
	/// <para>This <c>enum</c> defines a set of the features available for a
	/// <see cref="Coupon"/> instance.</para>
	/// </remarks>
	public enum CouponProperty
    {
		/// <summary>
		/// The ID of the item.
		/// </summary>
        [EnumMember]
        Id
		/// <summary>
		/// The code of the item.
		/// </summary>
		, [EnumMember]
        Code
		/// <summary>
		/// The baseAmountCurrencyId of the item.
		/// </summary>
		, [EnumMember]
        CurrencyId
		/// <summary>
		/// The description of the item.
		/// </summary>
		, [EnumMember]
        Description
		/// <summary>
		/// The expirationDate of the item.
		/// </summary>
		, [EnumMember]
        ExpirationDate
		/// <summary>
		/// The startDate of the item.
		/// </summary>
		, [EnumMember]
        StartDate
		/// <summary>
		/// The discountType of the item.
		/// </summary>
		, [EnumMember]
        DiscountType
		/// <summary>
		/// The discountValue of the item.
		/// </summary>
		, [EnumMember]
        DiscountValue
		/// <summary>
		/// The applyOneTime of the item.
		/// </summary>
		, [EnumMember]
        ApplyOneTime
		/// <summary>
		/// The maximumUses of the item.
		/// </summary>
		, [EnumMember]
        MaximumUses
		/// <summary>
		/// The minimumAmount of the item.
		/// </summary>
		, [EnumMember]
        MinimumAmount
		/// <summary>
		/// The maximumAmount of the item.
		/// </summary>
		, [EnumMember]
        MaximumAmount
		/// <summary>
		/// The couponType of the item.
		/// </summary>
		, [EnumMember]
        CouponType
		/// <summary>
		/// The isActive of the item.
		/// </summary>
		, [EnumMember]
        IsActive
		/// <summary>
		/// The isCombinable of the item.
		/// </summary>
		, [EnumMember]
        IsCombinable
		/// <summary>
		/// The siRedeemable of the item.
		/// </summary>
		, [EnumMember]
        IsRedeemable
		/// <summary>
		/// The useCount of the item.
		/// </summary>
		, [EnumMember]
        UseCount
        /// <summary>
        /// IsApplicabletoSubscriptions
        /// </summary>
        , [EnumMember]
        IsApplicabletoSubscriptions
        /// <summary>
        /// AppliesToQuantity
        /// </summary>
        , [EnumMember]
        AppliesToQuantity
    }
	#endregion
}
