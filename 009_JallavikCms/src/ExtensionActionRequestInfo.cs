/*
 * Converts an action request and its recipients into an XML element, and reads an error message
 * back from an XML reply whose root is ExtensionInfo.
 */
namespace Jallavik.Cms
{
    using System.Xml;

    using Jallavik.Cms.Community;

    public class ExtensionActionRequestInfo
    {
        /// <summary>
        /// Builds an ActionRequestInfo element with the request's Id, SenderId and object type as
        /// an integer, plus one RecipientInfo child per recipient in enumeration order. The element
        /// belongs to a new XmlDocument and is never made its root, so a caller must import it
        /// before adding it to another document.
        /// </summary>
        public static XmlElement GenerateXml(ActionRequest actionRequest, ActionRecipientCollection recipients)
        {

            XmlDocument xmlDocument = new XmlDocument();
            XmlElement rootElement = xmlDocument.CreateElement("ActionRequestInfo");

            rootElement.SetAttribute("Id", actionRequest.Id.ToString());
            rootElement.SetAttribute("SenderId", actionRequest.SenderId.ToString());
            rootElement.SetAttribute("ActionRequestType", ((int)actionRequest.GetObjectType()).ToString());

            foreach (ActionRecipient recipient in recipients)
            {
                XmlElement recipientElement = (XmlElement)rootElement.AppendChild(xmlDocument.CreateElement("RecipientInfo"));
                recipientElement.SetAttribute("DisplayName", recipient.DisplayName);
                recipientElement.SetAttribute("Email", recipient.Email);
                recipientElement.SetAttribute("FirstName", recipient.FirstName);
                recipientElement.SetAttribute("LastName", recipient.LastName);
                recipientElement.SetAttribute("IsUser", recipient.IsUser.ToString());
                recipientElement.SetAttribute("UserId", recipient.UserId.ToString());
            }

            return rootElement;
        }

        public static string GetErrorMessage(string xml)
        {

            XmlDocument doc = new XmlDocument();
            // LoadXml throws on malformed input, so an unparsable reply never reaches the lookup
            // below.
            doc.LoadXml(xml);

            // The absolute path is evaluated from the document root, and the indexer yields null
            // when nothing matches. A missing ActionRequestInfo node and a missing ErrorMessage
            // attribute therefore both end in an empty string.
            XmlNode actionRequestInfoNode = doc.DocumentElement.SelectNodes("/ExtensionInfo/ActionRequestInfo")[0];

            if (actionRequestInfoNode != null)
            {
                XmlAttribute errorMessageAttribute = actionRequestInfoNode.Attributes["ErrorMessage"];
                if (errorMessageAttribute != null)
                {
                    return errorMessageAttribute.Value;
                }
            }

            return "";
        }
    }
}
