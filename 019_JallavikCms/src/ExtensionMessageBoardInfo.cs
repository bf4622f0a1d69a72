// ReSharper disable once CheckNamespace
namespace Jallavik.Cms {
    using System.ComponentModel;
    using System.Xml;

    /// <summary>
    /// Works like the flag helper but for message board posts: builds a MessageBoardInfo element
    /// and reads ErrorMessage back from XML shaped as ExtensionInfo/MessageBoardInfo.
    /// </summary>
    public static class ExtensionMessageBoardInfo {
        /// <summary>
        /// Generates XML DOM object from the message board data.
        /// </summary>
        /// <returns>XMLElement containing info from the message board info object</returns>
        public static XmlElement GenerateXml(ref MessageBoardData messageBoardData) {
            XmlElement xmlElement;
            XmlDocument xmlDoc;
            xmlDoc = new XmlDocument();
            // The element belongs to this local document, so a caller that adds it to another
            // document must import it first.
            xmlElement = xmlDoc.CreateElement("MessageBoardInfo");

            //Update XMLElement with appropriate fields from message
            xmlElement.SetAttribute("MessageId", (messageBoardData.MessageId.ToString()));
            xmlElement.SetAttribute("MessageText", (messageBoardData.MessageText));
            xmlElement.SetAttribute("ObjectId", (messageBoardData.ObjectId.ToString()));
            // XML attribute names are case-sensitive, so consumers must match "Objecttype" here
            // and "UserLastname" below exactly as written.
            xmlElement.SetAttribute("Objecttype", (messageBoardData.ObjectType.ToString()));
            xmlElement.SetAttribute("UserId", (messageBoardData.UserId.ToString()));
            xmlElement.SetAttribute("DateCreated", (messageBoardData.DateCreated.ToString()));
            xmlElement.SetAttribute("DateModified", (messageBoardData.DateModified.ToString()));
            xmlElement.SetAttribute("LanguageId", (messageBoardData.LanguageId.ToString()));
            xmlElement.SetAttribute("UserFirstName", (messageBoardData.UserFirstName));
            xmlElement.SetAttribute("UserLastname", (messageBoardData.UserLastname));
            xmlElement.SetAttribute("UserName", (messageBoardData.UserName));
            xmlElement.SetAttribute("UserAvatar", (messageBoardData.UserAvatar));
            xmlElement.SetAttribute("DisplayName", (messageBoardData.DisplayName));
            xmlElement.SetAttribute("DisplayUserName", (messageBoardData.DisplayUserName));
            xmlElement.SetAttribute("UserEmailAddress", (messageBoardData.UserEmailAddress));
            xmlElement.SetAttribute("Status", (messageBoardData.Status));
            xmlElement.SetAttribute("AllowDelete", (messageBoardData.AllowDelete.ToString()));
            xmlElement.SetAttribute("AllowApproval", (messageBoardData.AllowApproval.ToString()));

            // ErrorMessage starts empty. GetErrorMessage reads this same attribute back, so an
            // empty value there means no message was set.
            xmlElement.SetAttribute("ErrorMessage", (string.Empty));

            return xmlElement;
        }

        /// <summary>
        /// Determine if there are any error messages in the current class.
        /// </summary>
        public static string GetErrorMessage(string xml) {
            XmlDocument doc = new XmlDocument();
            // With no resolver, LoadXml does not fetch external resources such as DTDs named in
            // the input.
            doc.XmlResolver = null;

            doc.LoadXml(xml);

            // The path is absolute, so it matches only when the root is ExtensionInfo. With no
            // match the indexer yields null and the method returns an empty string.
            XmlNode node = doc.DocumentElement.SelectNodes(@"/ExtensionInfo/MessageBoardInfo")[0];

            return node != null ? node.Attributes["ErrorMessage"].Value : string.Empty;
        }
    }
}
