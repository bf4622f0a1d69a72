namespace Jallavik.Cms.Commerce
{
    using System;
    using System.Xml.Serialization;

    #region EntryAttributeProperty Enum

    /// <summary>
    /// Represents the <see cref="EntryAttributeProperty"/>.
    /// </summary>
    /// <remarks>
    /// <para>This <c>enum</c> defines a set of the features available for
    /// an entry product attribute instance 
    /// (<see cref="Jallavik.Cms.Commerce.EntryAttributeData" />).</para>
    /// </remarks>
    public enum EntryAttributeProperty
    { 
        /// <summary>
        /// The ID of the item.
        /// </summary>
        [XmlEnum] 
        Id
        /// <summary>
        /// The product type attribute's id.
        /// </summary>
        , [XmlEnum] 
        ProductTypeAttributeId
        /// <summary>
        /// The attribute's entry id.
        /// </summary>
        , [XmlEnum] 
        EntryId
        /// <summary>
        /// The attribute's version id.
        /// </summary>
        , [XmlEnum] 
        VersionId
        /// <summary>
        /// The attribute's name.
        /// </summary>
        , [XmlEnum] 
        Name
        /// <summary>
        /// The attribute's display order.
        /// </summary>
        , [XmlEnum] 
        DisplayOrder
        /// <summary>
        /// The attribute's data type.
        /// </summary>
        , [XmlEnum]
        DataType
        /// <summary>
        /// The attribute's current value.
        /// </summary> 
        , [XmlEnum]
        CurrentValue
    } 

    #endregion
}
