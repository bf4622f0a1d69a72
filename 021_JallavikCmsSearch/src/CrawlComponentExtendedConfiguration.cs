using System.Xml.Serialization;
namespace Jallavik.Cms.Search{using System;[Serializable]
[XmlRoot("SearchServerCrawlComponent")]
public class CrawlComponentExtendedConfiguration:ExtendedConfiguration{[XmlElement("Id")]
public Guid Id{get;set;}[XmlElement("Name")]
public string Name{get;set;}public static CrawlComponentExtendedConfiguration FromXml(string xml){return Deserialize<CrawlComponentExtendedConfiguration>(xml);}public static string ToXml(CrawlComponentExtendedConfiguration component){return Serialize<CrawlComponentExtendedConfiguration>(component);}}}
