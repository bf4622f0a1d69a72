/*
 * Describes a named list of choices for a form field, mapped by XmlSerializer onto attributes of
 * one element with each choice as a child item element.
 */
using System;
using System.Xml;
using System.Xml.Serialization;

namespace Jallavik.Cms
{
	[Serializable()]
	public class FormFieldDatalist
	{
		private string m_Name;
        /// <summary>
        /// Unlike the other strings, this starts empty rather than null, so XmlSerializer writes
        /// the ektdesignns_datanamespaces attribute even when never set, while null attributes are
        /// left out.
        /// </summary>
        private string m_DataNamespaces = "";
		private FormFieldDatalistItem[] m_DatalistItems;
		private string m_Language;
		private string m_DataSrc;
		private string m_DataSelect;
		private string m_CaptionXPath;
		private string m_ValueXPath;
		
		[XmlAttribute("name")]
		public string Name
		{
			get { return this.m_Name; }
			set { this.m_Name = value; }
		}  //End Name

		[XmlAttribute("xml:lang")]
		public string Language
		{
			get { return this.m_Language; }
			set { this.m_Language = value; }
		}  //End Language

		/// <summary>
		/// With XmlElement on an array, each entry becomes a sibling item element directly under
		/// the list, with no wrapping element; a null array writes none.
		/// </summary>
		[XmlElement("item")]
		public FormFieldDatalistItem[] DatalistItems
		{
			get { return this.m_DatalistItems; }
			set { this.m_DatalistItems = value; }
		}  //End DatalistItems
		
		[XmlAttribute("ektdesignns_datasrc")]
		public string DataSrc
		{
			get { return this.m_DataSrc; }
			set { this.m_DataSrc = value; }
		}  //End DataSrc
		
		[XmlAttribute("ektdesignns_dataselect")]
		public string DataSelect
		{
			get { return this.m_DataSelect; }
			set { this.m_DataSelect = value; }
		}  //End DataSelect

		[XmlAttribute("ektdesignns_captionxpath")]
		public string CaptionXPath
		{
			get { return this.m_CaptionXPath; }
			set { this.m_CaptionXPath = value; }
		}  //End CaptionXPath		

		[XmlAttribute("ektdesignns_valuexpath")]
		public string ValueXPath
		{
			get { return this.m_ValueXPath; }
			set { this.m_ValueXPath = value; }
		}  //End ValueXPath		
        
        [XmlAttribute("ektdesignns_datanamespaces")]
        public string DataNamespaces
        {
            get { return this.m_DataNamespaces; }
            set { this.m_DataNamespaces = value; }
        }  //End DataNamespaces      
	}  //End FormFieldDatalist  
}  //End Jallavik 
