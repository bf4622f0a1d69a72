using System;
using Jallavik.Cms.Common;

namespace Jallavik.Cms.Commerce
{
    /// <summary>
    /// Sort and filter fields for pricebooks, marked Serializable.
    /// </summary>
    [Serializable]
    public enum PricebookProperty
    {
        Id,
        Description,
        IsEnabled,
        PricebookName,
        DateCreated,
        DateModified,
        /// <summary>
        /// The names the commerce data layer (Jallavik.Cms.Commerce) uses: the aliases name the members above, the others are columns of its own.
        /// </summary>
        PricebookId = Id,
        Name = PricebookName,
        Enabled = IsEnabled,
        LastEditDate = DateModified
    }
}
