namespace Jallavik.Cms.Commerce
{
    using System;

    //---------------------------------------------------------------------------
    // CountryProperty
    //---------------------------------------------------------------------------

	#region CountryProperty Enum
	/// <summary>
	/// Represents the <see cref="CountryProperty"/>.
	/// </summary>
	/// <remarks>
	/// <para>This <c>enum</c> defines a set of the features available for a
	/// <see cref="Country"/> instance.</para>
	/// </remarks>
	[Serializable()]
    public enum CountryProperty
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
        /// The shortISOCode of the item.
        /// </summary>
        , ShortIsoCode
        /// <summary>
        /// The LongISOCode of the item.
        /// </summary>
        , LongIsoCode
        /// <summary>
        /// Indicates whether the item is enabled.
        /// </summary>
        , IsEnabled
        /// <summary>
        /// The names the targeting rule's country list uses.
        /// </summary>
        , Active = IsEnabled
        , Order = IsEnabled + 1
        /// <summary>
        /// The names the commerce data layer (Jallavik.Cms.Commerce) uses: the aliases name the members above, the others are columns of its own.
        /// </summary>
        , Enabled = IsEnabled
    }
	#endregion
}
