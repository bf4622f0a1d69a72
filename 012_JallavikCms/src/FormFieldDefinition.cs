/*
 * Describes one form field as an XML element, with the shown label as text content and its name,
 * types, content kind, XPath, datalist name and language as attributes.
 */
using System;
using System.Xml;
using System.Xml.Serialization;

namespace Jallavik.Cms
{
	[Serializable()]
	public class FormFieldDefinition
	{
		/// <summary>
		/// All fields start null, and XmlSerializer leaves null string attributes out, so only the
		/// values that were set appear in the output.
		/// </summary>
		private string m_FieldName;
		private string m_DisplayName;
		private string m_Datatype;
		private string m_Basetype;
		private string m_ContentType;
		private string m_XPath;
		private string m_DatalistName;
		private string m_Language;
        
		[XmlAttribute("name")]
		public string FieldName
		{
			get { return this.m_FieldName; }
			set { this.m_FieldName = value; }
		}  //End FieldName

		[XmlText()]
		public string DisplayName
		{
			get { return this.m_DisplayName; }
			set { this.m_DisplayName = value; }
		}  //End DisplayName

		[XmlAttribute("datatype")]
		public string Datatype
		{
			get { return this.m_Datatype; }
			set { this.m_Datatype = value; }
		}  //End Datatype

		[XmlAttribute("basetype")]
		public string Basetype
		{
			get { return this.m_Basetype; }
			set { this.m_Basetype = value; }
		}  //End Basetype

		[XmlAttribute("content")]
		public string ContentType
		{
			get { return this.m_ContentType; }
			set { this.m_ContentType = value; }
		}  //End ContentType

		[XmlAttribute("xpath")]
		public string XPath
		{
			get { return this.m_XPath; }
			set { this.m_XPath = value; }
		}  //End XPath

		/// <summary>
		/// Holds the datalist's name as a plain string; nothing here checks that a list with that
		/// name exists.
		/// </summary>
		[XmlAttribute("datalist")]
		public string DatalistName
		{
			get { return this.m_DatalistName; }
			set { this.m_DatalistName = value; }
		}  //End DatalistName

		[XmlAttribute("xml:lang")]
		public string Language
		{
			get { return this.m_Language; }
			set { this.m_Language = value; }
		}  //End Language
	}  //End FormFieldDefinition
}  //End Jallavik
