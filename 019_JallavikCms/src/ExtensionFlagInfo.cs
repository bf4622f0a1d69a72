/*
 * Turns content flag data into a FlagInfo XML element and reads an error message back out of XML
 * of the same shape. GenerateXml copies each flag, content and flagged-user field into a string
 * attribute, with Cancel set to "False" and ErrorMessage left empty. GetErrorMessage looks for
 * that ErrorMessage attribute on a FlagInfo child of an ExtensionInfo root.
 */
namespace Jallavik.Cms {
    using System.Xml;

    public class ExtensionFlagInfo {
        public ExtensionFlagInfo(ref ContentFlagData data) {}

        /// <summary>
        /// Generates XML DOM object from the content flag data.
        /// </summary>
        public static XmlElement GenerateXml(ref ContentFlagData data) {
            // The element belongs to this local document, so a caller that adds it to another
            // document must import it first.
            XmlDocument doc = new XmlDocument();
            XmlElement result = doc.CreateElement("FlagInfo");

            //Update XMLElement with appropriate fields from the flag
            result.SetAttribute("EntryId", data.EntryId.ToString());
            result.SetAttribute("FlagId", data.FlagId.ToString());
            result.SetAttribute("FlagDate", data.FlagDate.ToString());
            result.SetAttribute("FlagName", data.FlagName);
            result.SetAttribute("FlagComment", data.FlagComment);
            result.SetAttribute("ContentHTML", data.Html);
            result.SetAttribute("ContentID", data.Id.ToString());
            result.SetAttribute("ContentLanguage", data.LanguageId.ToString());
            result.SetAttribute("ContentTitle", data.Title);
            result.SetAttribute("UserAvatar", data.FlaggedUser.Avatar);
            result.SetAttribute("UserDisplayName", data.FlaggedUser.DisplayUserName);
            result.SetAttribute("UserFirstName", data.FlaggedUser.FirstName);
            result.SetAttribute("UserID", data.FlaggedUser.Id.ToString());
            result.SetAttribute("UserLastName", data.FlaggedUser.LastName);
            result.SetAttribute("UserName", data.FlaggedUser.Username);
            result.SetAttribute("VisitorID", data.VisitorID);
            result.SetAttribute("Cancel", "False");
            result.SetAttribute("ErrorMessage", string.Empty);

            return result;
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
            XmlNode node = doc.DocumentElement.SelectNodes(@"/ExtensionInfo/FlagInfo")[0];

            return node != null ? node.Attributes["ErrorMessage"].Value : string.Empty;
        }
    }
}
