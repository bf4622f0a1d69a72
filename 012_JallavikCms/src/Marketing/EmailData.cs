namespace Jallavik.Cms.Marketing
{
    using System;
    using System.Collections.Generic;
    using Jallavik.Cms;

    /// <summary>
    /// Describes email content.
    /// </summary>
    [Serializable]
    public class EmailData : IXML
    {
        /// <summary>
        /// Constructor for EmailData.
        /// </summary>
        public EmailData()
        {

            // Subjects is created up front, so it is never null on a new instance. Lists and
            // AdditionalEmails are not created here and stay null until set.
            this.Subjects = new SubjectsData();
        }

        /// <summary>
        /// Gets or sets the reply-to address.
        /// </summary>
        public string From { get; set; }

        /// <summary>
        /// Gets or sets the subject(s) and weight(s) of the message.
        /// </summary>
        public SubjectsData Subjects { get; set; }
        
        /// <summary>
        /// Gets or sets the text version of the email.
        /// </summary>
        public string TextVersion { get; set; }

        /// <summary>
        /// Gets or sets the content ID of the email.
        /// </summary>
        public long ContentId { get; set; }

        /// <summary>
        /// Gets or sets the content language of the email.
        /// </summary>
        public long ContentLanguage { get; set; }
        
        /// <summary>
        /// Gets or sets the base URL of the email.
        /// </summary>
        public string BaseURL { get; set; }
        
        /// <summary>
        /// Gets or sets the specified code.
        /// </summary>
        public string Code { get; set; }
        
        /// <summary>
        /// Gets or sets the list ids of the list(s) associated with the email.
        /// </summary>
        public List<long> Lists { get; set; }

        /// <summary>
        /// Gets or sets blind copy email addresses to receive emails.
        /// </summary>
        public List<string> AdditionalEmails { get; set; }

        /// <summary>
        /// Gets or sets the HTML body of the email.
        /// </summary>
        public string HTMLVersion { get; set; }

        /// <summary>
        /// Gets or sets the web page version of the email.
        /// </summary>
        public string ViewAsWebPageUrl { get; set; }

        /// <summary>
        /// Gets or sets the start date for send an email for the campaigns
        /// </summary>
        public DateTime ScheduleStartDate { get; set; }

        /// <summary>
        /// Whether this is a test email or not
        /// </summary>
        public bool IsTestEmail { get; set; }

        /// <summary>
        /// Serializes an object into XML.
        /// </summary>
        /// <returns>XML string representation of the object.</returns>
        public string SerializeToXML()
        {
            string xml = string.Empty;

            try
            {
                // This uses the runtime type, so a QueuedEmailData writes its own root element and
                // its extra properties.
                System.Xml.Serialization.XmlSerializer serializer = new System.Xml.Serialization.XmlSerializer(this.GetType());
                using (System.IO.StringWriter writer = new System.IO.StringWriter())
                {
                    serializer.Serialize(writer, this);
                    xml = writer.ToString();
                }

            }
            catch (Exception ex)
            {
                // Any failure is logged and turned into null, so callers must check for null
                // rather than catch an exception.
                EkException.LogException(ex);
                return null;
            }
            return xml;
        }

        /// <summary>
        /// Deserialize EmailData.
        /// </summary>
        /// <param name="xml">The XML to deserialize.</param>
        /// <returns>Returns an instance of EmailData.</returns>
        public static EmailData Deserialize(string xml)
        {
            // The serializer is built outside the try block, so an exception from its construction
            // reaches the caller instead of becoming null.
            System.Xml.Serialization.XmlSerializer serializer = new System.Xml.Serialization.XmlSerializer(typeof(EmailData));

            EmailData data = null;

            try
            {
                // A null xml argument makes StringReader throw, which is caught and gives null.
                // The input must have an EmailData root element. XML written from a
                // QueuedEmailData has a different root and also gives null.
                using (System.IO.StringReader reader = new System.IO.StringReader(xml))
                {
                    data = (EmailData)serializer.Deserialize(reader);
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
