namespace Jallavik.Cms.Common
{
    using System;

    /// <summary>
    /// This typed enum is used specify a property to retreive by.
    /// </summary>
    public enum UserCustomProperty
    {
        /// <summary>
        /// Members are numbered in order, so only append new ones.
        /// </summary>
        Id,
        Name,
        ValueType,
        DisplayValueType,
        IsRequired,
        LanguageId,
        MaxValue,
        MinValue,
        ValidationType,
        ValidationMsg,
        PostJSCall,
        ValueString,
        // Other names callers use for the same properties.
        ID = Id,
        Label = Name,
        Required = IsRequired,
        ContentLanguage = LanguageId
    }
}
