namespace Jallavik.Cms.Commerce
{
    using System;
    using Jallavik.Cms;
    using Jallavik.Cms.Content;

    //---------------------------------------------------------------------------
    // ContractProperty
    //---------------------------------------------------------------------------

    #region ContractProperty Enum

    /// <summary>
    /// Represents the <see cref="ContractProperty"/>.
    /// </summary>
    /// <remarks>
    /// <para>This <c>enum</c> defines a set of the features available for a
    /// <see cref="ContractData"/> instance.</para>
    /// </remarks>
    public enum ContractProperty
    {
        /// <summary>
        /// The ID of the item.
        /// </summary>
        Id
        /// <summary>
        /// The name of the item.
        /// </summary>
        , Name
    }

    #endregion
}
