namespace Jallavik.Cms.Common
{
    using System;

    /// <summary>
    /// Flags used to express which properties to retrieve when returning lists of 
    /// objects. This will nearly match to some of the properties on each object, 
    /// but is a denormalization. This solution is an attempt to reconcile the desire 
    /// to disconnect the service layer from obviously connected classes, like those
    /// emitted by LINQToSQL
    /// </summary>
    public enum TagProperty
    {
        /// <summary>
        /// Filter and sort properties for tags. Values are positional, so reordering them changes
        /// their meaning.
        /// </summary>
        Id,
        Text,
        LanguageId,
        Type
    }
}
