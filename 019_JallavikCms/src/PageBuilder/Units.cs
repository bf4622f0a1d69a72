/*
 * Units for a page-builder column width, serialized as XML in the "PB" namespace with fixed
 * numeric values.
 */
namespace Jallavik.Cms.PageBuilder
{
    using System;
    using System.Xml.Serialization;

    [XmlRoot(Namespace = "PB")]
    [XmlType(Namespace = "PB")]
    [Serializable()]
    public enum Units
    {
        pixels = 0,

        em = 1,
        
        percent = 2,

        custom = 3
    }
}
