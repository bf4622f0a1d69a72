using Jallavik.Cms;
using System;

namespace Jallavik.Cms.Commerce
{

    //---------------------------------------------------------------------------
    // CreditCardTypeProperty
    //---------------------------------------------------------------------------

	#region CreditCardTypeProperty Enum
	/// <summary>
	/// Represents the <see cref="CreditCardTypeProperty"/>.
	/// </summary>
	/// <remarks>
	/// <para>This <c>enum</c> defines a set of the features available for a
	/// <see cref="CreditCardType"/> instance.</para>
	/// </remarks>
	[Serializable()]
	public enum CreditCardTypeProperty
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
		/// Indicates whether the item is accepted.
		/// </summary>
		, IsAccepted
		/// <summary>
		/// The names the commerce data layer (Jallavik.Cms.Commerce) uses: the aliases name the members above, the others are columns of its own.
		/// </summary>
		, Image
		, Regex
		, IsEnabled = IsAccepted
	}
	#endregion

}
