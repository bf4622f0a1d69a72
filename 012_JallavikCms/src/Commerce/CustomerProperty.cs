using Jallavik.Cms;
using System;

namespace Jallavik.Cms.Commerce
{

    //---------------------------------------------------------------------------
    // CustomerProperty
    //---------------------------------------------------------------------------

	#region CustomerProperty Enum
	/// <summary>
	/// Represents the <see cref="CustomerProperty"/>.
	/// </summary>
	/// <remarks>
	/// <para>This <c>enum</c> defines a set of the features available for a
	/// <see cref="Customer"/> instance.</para>
	/// </remarks>
	[Serializable()]
    public enum CustomerProperty
    {
        /// <summary>
        /// The ID of the item.
        /// </summary>
        Id
        /// <summary>
        /// The displayName of the item.
        /// </summary>
        , DisplayName
        /// <summary>
        /// The firstName of the item.
        /// </summary>
        , FirstName
        /// <summary>
        /// The lastName of the item.
        /// </summary>
        , LastName
        /// <summary>
        /// Indicates whether the item is a member.
        /// </summary>
        , IsMember
        /// <summary>
        /// The emailAddress of the item.
        /// </summary>
        , EmailAddress
        /// <summary>
        /// The userName of the item.
        /// </summary>
        , UserName
        /// <summary>
        /// The languageId of the item.
        /// </summary>
        , LanguageId
        /// <summary>
        /// The shippingAddressId of the item.
        /// </summary>
        , ShippingAddressId
        /// <summary>
        /// The billingAddressId of the item.
        /// </summary>
        , BillingAddressId
        /// <summary>
        /// The totalOrders of the item.
        /// </summary>
        , TotalOrders
        /// <summary>
        /// The totalOrderValue of the item.
        /// </summary>
        , TotalOrderValue
        /// <summary>
        /// Indicates whether the item has been deleted.
        /// </summary>
        , IsDeleted
        /// <summary>
        /// The dateCreated of the item.
        /// </summary>
        , DateCreated
        /// <summary>
        /// The names the commerce data layer (Jallavik.Cms.Commerce) uses: the aliases name the members above, the others are columns of its own.
        /// </summary>
        , Username
        , Email = EmailAddress
        , Language = LanguageId
        , OrderValue = TotalOrderValue
    }
	#endregion

}
