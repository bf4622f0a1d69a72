/*
 * One choice in a form datalist: the stored value is an attribute and the shown text is the
 * element's own text content.
 */
using System;
using System.Xml;
using System.Xml.Serialization;

namespace Jallavik.Cms
{
	[Serializable()]
	public class FormFieldDatalistItem
	{
		private string m_DataValue;
		private string m_DisplayValue;
		private bool m_IsDefault;
		private bool m_IsEnabled;
		
		[XmlAttribute("value")]
		public string DataValue
		{
			get { return this.m_DataValue; }
			set { this.m_DataValue = value; }
		}  //End DataValue

		[XmlText()]
		public string DisplayValue
		{
			get { return this.m_DisplayValue; }
			set { this.m_DisplayValue = value; }
		}  //End DisplayValue

		/// <summary>
		/// Both bool flags are non-nullable, so XmlSerializer always writes default and enabled, as
		/// false when unset.
		/// </summary>
		[XmlAttribute("default")]
		public bool IsDefault
		{
			get { return this.m_IsDefault; }
			set { this.m_IsDefault = value; }
		}  //End IsDefault

		[XmlAttribute("enabled")]
		public bool IsEnabled
		{
			get { return this.m_IsEnabled; }
			set { this.m_IsEnabled = value; }
		}  //End IsEnabled
	}  //End FormFieldDatalistItem
}  //End Jallavik
