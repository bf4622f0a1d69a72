using Jallavik.Cms;
using System;

namespace Jallavik.Cms.Commerce
{

    //---------------------------------------------------------------------------
    // CurrencyProperty
    //---------------------------------------------------------------------------

	#region CurrencyProperty Enum
	/// <summary>
	/// Represents the <see cref="CurrencyProperty"/>.
	/// </summary>
	/// <remarks>
	/// <para>This <c>enum</c> defines a set of the features available for a
	/// <see cref="Currency"/> instance.</para>
	/// </remarks>
	[Serializable()]
	public enum CurrencyProperty
	{
		/// <summary>
		/// The ID of the item.
		/// </summary>
		Id
		/// <summary>
		/// The name of the item.
		/// </summary>
		, Name
		/// <summary>
		/// The alphaIsoCode of the item.
		/// </summary>
		, AlphaIsoCode
		/// <summary>
		/// Indicates whether the item is enabled.
		/// </summary>
		, Enabled
		/// <summary>
		/// The cultureCode of the item.
		/// </summary>
		, CultureCode
		/// <summary>
		/// The names the commerce data layer (Jallavik.Cms.Commerce) uses: the aliases name the members above, the others are columns of its own.
		/// </summary>
		, DisplayOrder
		, LanguageId
		, IsActive = Enabled
	}
	#endregion

}
