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
    public enum SmartFormConfigurationProperty
    {
        /// <summary>
        /// Member order sets the numeric values. The misspelled Displaty names must stay as they
        /// are, because renaming them changes the names that are serialized and referenced.
        /// </summary>
        Id,
        Title,
        Description,
        PhysicalPath,
        LogicalPath,
        UserId,
        EditXslt,
        SaveXslt,
        DisplatyXslt1,
        DisplatyXslt2,
        DisplatyXslt3,
        DisplatyXslt4,
        DisplatyXslt5,
        XmlSchema,
        XmlNameSpace,
        XmlAdvConfig,
        DefaultXslt,
        Type,
        SecondType,
        FieldList,
        PackageXslt,
        PackageDisplayXslt,
        // Other names callers use for the same properties.
        Xslt1 = DisplatyXslt1,
        Xslt2 = DisplatyXslt2,
        Xslt3 = DisplatyXslt3,
        Xslt4 = DisplatyXslt4,
        Xslt5 = DisplatyXslt5,
        XmlNamespace = XmlNameSpace,
        TypeDetail = XmlAdvConfig
    }
}
