using System.Xml.Serialization;
namespace Jallavik.Cms.Search{using System;using System.Collections.Generic;[Serializable]
[XmlRoot("SearchServerQueryComponent")]
public class QueryComponentExtendedConfiguration:ExtendedConfiguration{[XmlElement("Id")]
public Guid Id{get;set;}[XmlElement("Name")]
public string Name{get;set;}public static QueryComponentExtendedConfiguration FromXml(string xml){return Deserialize<QueryComponentExtendedConfiguration>(xml);}public static string ToXml(QueryComponentExtendedConfiguration component){return Serialize<QueryComponentExtendedConfiguration>(component);}}}
