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
	}
	#endregion

}
