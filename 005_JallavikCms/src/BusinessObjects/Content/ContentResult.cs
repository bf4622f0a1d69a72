/*
 * Result subclass that carries one content item, serialized as an XML element named Item.
 */
namespace Jallavik.Cms.BusinessObjects.Content
{
    using System.Xml.Serialization;
    using Jallavik.Cms.Common;

    internal class ContentResult : Result
    {
        [XmlElement]
        public ContentBase Item;

        public ContentResult()
        {
        }
    }
}
