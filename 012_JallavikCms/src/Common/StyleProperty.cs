namespace Jallavik.Cms.Common
{
    using System;

    /// <summary>
    /// This typed enum is used specify a property to retreive by.
    /// </summary>
    [Serializable]
    public enum StyleProperty
    {
        /// <summary>
        /// Member values follow declaration order, so new properties go at the end.
        /// </summary>
        Id,
        Name,
        Type,
        Taglist,
        Value,
        SampleValue
    }
}
