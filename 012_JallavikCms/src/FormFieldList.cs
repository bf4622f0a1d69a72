/*
 * Root fieldlist element for XmlSerializer, holding field and datalist entries as repeated child
 * elements; both arrays are null until set.
 */
using System;
using System.Xml;
using System.Xml.Serialization;

namespace Jallavik.Cms
{
	[Serializable()]
	[XmlRoot("fieldlist")]
	public class FormFieldList
	{
		private FormFieldDefinition[] m_Fields;
		private FormFieldDatalist[] m_Datalists;
		
		[XmlElement("field")]
		public FormFieldDefinition[] Fields
		{
			get { return this.m_Fields; }
			set { this.m_Fields = value; }
		}  //End Fields

		[XmlElement("datalist")]
		public FormFieldDatalist[] Datalists
		{
			get { return this.m_Datalists; }
			set { this.m_Datalists = value; }
		}  //End DataLists
	}  //End FormFieldList
}  //End Jallavik
