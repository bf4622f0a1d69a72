/*
 * Names the product type fields, such as XSLT and XML schema settings, editor and date data and
 * configuration classes, that criteria sort or filter by. The 27 members marked EnumMember take
 * values 0 to 26, and the trailing aliases carry no EnumMember and reuse those values.
 */
using System.Runtime.Serialization;

namespace Jallavik.Cms.Commerce
{
    public enum ProductTypeProperty
    {
        [EnumMember]
        Id,
        [EnumMember]
        Title,
        [EnumMember]
        Description,
        [EnumMember]
        EditXslt,
        [EnumMember]
        SaveXslt,
        [EnumMember]
        Xslt1,
        [EnumMember]
        Xslt2,
        [EnumMember]
        Xslt3,
        [EnumMember]
        Xslt4,
        [EnumMember]
        Xslt5,
        [EnumMember]
        XmlSchema,
        [EnumMember]
        XmlNamespace,
        [EnumMember]
        XmlAdvConfig,
        [EnumMember]
        DateCreated,
        [EnumMember]
        LastEditDate,
        [EnumMember]
        UserId,
        [EnumMember]
        EditorFirstName,
        [EnumMember]
        EditorLastName,
        [EnumMember]
        PhysicalPath,
        [EnumMember]
        LogicalPath,
        [EnumMember]
        DefaultXslt,
        [EnumMember]
        PackageXslt,
        [EnumMember]
        PackageDisplayXslt,
        [EnumMember]
        FieldList,
        [EnumMember]
        ConfigClass,
        [EnumMember]
        SecondaryConfig,
        [EnumMember]
        SubscriptionProvider,
        /// <summary>
        /// The names the commerce data layer (Jallavik.Cms.Commerce) uses: the aliases name the members above, the others are columns of its own.
        /// </summary>
        XmlNameSpace = XmlNamespace,
        /// <summary>
        /// DateModified equals LastEditDate, 14, and ConfigurationType equals ConfigClass, 24, so
        /// criteria built with either name refer to the same field.
        /// </summary>
        DateModified = LastEditDate,
        LastEditFirstName = EditorFirstName,
        LastEditLastName = EditorLastName,
        /// <summary>
        /// Fieldlist and FieldList differ only in letter case and share 23, so a case-insensitive
        /// parse resolves to the same value either way.
        /// </summary>
        Fieldlist = FieldList,
        ConfigurationType = ConfigClass,
        SecondaryConfigurationType = SecondaryConfig
    }
}
