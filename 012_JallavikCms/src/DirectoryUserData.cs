namespace Jallavik.Cms
{
    using System;
    using System.Text;
    using Jallavik.Cms.Common;
    using System.Xml.Serialization;
    using System.IO;
    /// <summary>
    /// Class to contain Directory information for users
    /// </summary>
    [Serializable()]
    public class DirectoryUserData : UserBaseData
    {
        #region Method
        /// <summary>
        /// Method to create the XML for this class
        /// </summary>
        /// <returns>String - XML</returns>
        public override string ToString()
        {
            //Use Reflections to generate XML
            string m_strXml = string.Empty;
            // The string is local and always empty here, so the XML is built on every call and
            // never kept.
            try
            {
                if (string.IsNullOrEmpty(m_strXml))
                {
                    MemoryStream o = new MemoryStream();
                    Byte[] arData = null;
                    UTF8Encoding enc = new UTF8Encoding();
                    XmlSerializer xs = new XmlSerializer(typeof(DirectoryUserData));
                    xs.Serialize(o, this);
                    arData = o.ToArray();
                    m_strXml = System.Convert.ToBase64String(arData, 0, arData.Length);
                    m_strXml = enc.GetString(System.Convert.FromBase64String(m_strXml));
                }
            }
            catch
            {
                // Any serializer error gives an empty string instead of an exception.
                m_strXml = string.Empty;
            }
            return m_strXml;
        }

        #endregion
    }
}
