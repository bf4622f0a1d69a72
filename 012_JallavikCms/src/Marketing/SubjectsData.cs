namespace Jallavik.Cms.Marketing
{
    using System;
    using System.Collections.Generic;
    using System.Linq;
    using Jallavik.Cms;

    /// <summary>
    /// Describes subjects data.
    /// </summary>
    [Serializable]
    public class SubjectsData : IXML
    {
        /// <summary>
        /// Constructor.
        /// </summary>
        public SubjectsData()
        {
            // Items starts as an empty list, so a new instance serializes with no subjects rather
            // than holding a null list.
            this.Items = new List<SubjectWeightData>();
        }

        /// <summary>
        /// Gets or sets the subject item(s).
        /// </summary>
        public List<SubjectWeightData> Items { get; set; }
        
        /// <summary>
        /// Serializes an object into XML.
        /// </summary>
        /// <returns>XML string representation of the object.</returns>
        public string SerializeToXML()
        {
            string xml = string.Empty;

            try
            {
                // This follows the same pattern as EmailData: any failure is logged and null is
                // returned.
                System.Xml.Serialization.XmlSerializer serializer = new System.Xml.Serialization.XmlSerializer(this.GetType());
                using (System.IO.StringWriter writer = new System.IO.StringWriter())
                {
                    serializer.Serialize(writer, this);
                    xml = writer.ToString();
                }

            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                return null;
            }
            return xml;
        }

        /// <summary>
        /// Deserialize object from an XML.
        /// </summary>
        /// <param name="xml">The XML to deserialize.</param>
        /// <returns>Returns an instance of SubjectsData.</returns>
        public static SubjectsData Deserialize(string xml)
        {
            // The serializer is created outside the try block, so a failure here propagates to the
            // caller. Null or malformed input inside the try block returns null.
            System.Xml.Serialization.XmlSerializer serializer = new System.Xml.Serialization.XmlSerializer(typeof(SubjectsData));

            SubjectsData data = null;

            try
            {
                using (System.IO.StringReader reader = new System.IO.StringReader(xml))
                {
                    data = (SubjectsData)serializer.Deserialize(reader);
                }
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                return null;
            }
            return data;
        }
    }
}
