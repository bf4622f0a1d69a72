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
        DateModified
    }
}
