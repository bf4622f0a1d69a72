/*
 * Defines the client proxy the controls use for the site's server control web service at design
 * time, plus the enums its messages carry. CmsConnection.ws creates a ServerControlWS, sets its
 * Url to the site path, and then calls these methods. Each method makes a synchronous SOAP call
 * through SoapHttpClientProtocol.Invoke, using document/literal wrapped messages in the service
 * namespace. It then casts the first returned value to the method's return type.
 */
namespace Jallavik.Cms.Controls.CmsWebService
{
    using System.ComponentModel;
    using System.Web.Services;
    using System.Web.Services.Protocols;
    using System.Xml.Serialization;

    /// <summary>
    /// Client proxy of the site's server control web service (WorkArea/ServerControlWS.asmx, the
    /// setting WSPath), as a web reference generates it: the controls call it at design time, when no
    /// request is served. Only the operations and types the controls use.
    /// </summary>
    [WebServiceBinding(Name = "ServerControlWSSoap", Namespace = "http://www.jallavik.com/CMS/")]
    [DesignerCategory("code")]
    public partial class ServerControlWS : SoapHttpClientProtocol
    {
        /// <summary>
        /// Each operation's SOAP action is Ns followed by the operation name, and its request and
        /// response elements use this namespace too, so it has to match the namespace declared on
        /// the service and in the binding.
        /// </summary>
        private const string Ns = "http://www.jallavik.com/CMS/";

        [SoapDocumentMethod(Ns + "GetApplicationPath", RequestNamespace = Ns, ResponseNamespace = Ns, Use = System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle = SoapParameterStyle.Wrapped)]
        public string GetApplicationPath()
        {
            // With the wrapped style, Invoke returns the response values as an array with the
            // return value at index 0. An operation with no parameters still passes an empty
            // array, not null.
            return (string)Invoke("GetApplicationPath", new object[0])[0];
        }

        [SoapDocumentMethod(Ns + "LocalizeString", RequestNamespace = Ns, ResponseNamespace = Ns, Use = System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle = SoapParameterStyle.Wrapped)]
        public string LocalizeString(string resourceName, int languageId)
        {
            // Invoke serializes the array positionally, so the array's order must match the
            // parameter order of the service operation.
            return (string)Invoke("LocalizeString", new object[] { resourceName, languageId })[0];
        }

        [SoapDocumentMethod(Ns + "ShowLogin", RequestNamespace = Ns, ResponseNamespace = Ns, Use = System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle = SoapParameterStyle.Wrapped)]
        public string ShowLogin(int languageId, bool showHelp, bool hideLoginButton, bool designTime, AutoAddUserTypes autoAddType)
        {
            // The enum argument is written as its member name, for example Member, because
            // AutoAddUserTypes is XML-serialized.
            return (string)Invoke("ShowLogin", new object[] { languageId, showHelp, hideLoginButton, designTime, autoAddType })[0];
        }

        [SoapDocumentMethod(Ns + "ShowContentBlockEx", RequestNamespace = Ns, ResponseNamespace = Ns, Use = System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle = SoapParameterStyle.Wrapped)]
        public string ShowContentBlockEx(long contentId, string xslt, int overrideNumber, int languageId)
        {
            return (string)Invoke("ShowContentBlockEx", new object[] { contentId, xslt, overrideNumber, languageId })[0];
        }

        [SoapDocumentMethod(Ns + "GetLanguageList", RequestNamespace = Ns, ResponseNamespace = Ns, Use = System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle = SoapParameterStyle.Wrapped)]
        public System.Xml.XmlNode GetLanguageList()
        {
            // The language list comes back as a raw XmlNode, and callers read the XML themselves.
            return (System.Xml.XmlNode)Invoke("GetLanguageList", new object[0])[0];
        }
    }

    /// <summary>
    /// XmlType puts this enum in the service namespace. Values are exchanged as member names, so
    /// renaming a member changes the text sent to or expected from the service.
    /// </summary>
    [XmlType(Namespace = "http://www.jallavik.com/CMS/")]
    public enum AutoAddUserTypes { Author, Member, ANY, AdvancedMember, None, TypeUnknown, TypeAutoaddLDAPMember, UserFromAD, MemberUserFromAD, Disabled, ASPUser, Members }

    [XmlType(Namespace = "http://www.jallavik.com/CMS/")]
    public enum OrderByDirection { Descending = 0, Ascending = 1 }

    /// <summary>
    /// The explicit numbers serve code only. The XML carries the names, so, for example, Assets is
    /// sent as Assets, not 8.
    /// </summary>
    [XmlType(Namespace = "http://www.jallavik.com/CMS/")]
    public enum CMSContentType { AllTypes = -1, Undefined = 0, Content = 1, Forms = 2, Archive_Content = 3, Archive_Forms = 4, Assets = 8, Archive_Assets = 9, LibraryItem = 7, Multimedia = 104, Archive_Media = 12, NonLibraryContent = 99, DiscussionTopic = 1111, CatalogEntry = 3333 }

    [XmlType(Namespace = "http://www.jallavik.com/CMS/")]
    public enum ContentOrderBy { Title, Id, DateCreated, DateModified, LastEditorLname, LastEditorFname, ContentViewCount, ContentRatingAverage }

    [XmlType(Namespace = "http://www.jallavik.com/CMS/")]
    public enum TeasersOrderBy { Title, DateCreated, DateModified, LastEditorLname, LastEditorFname, Rated, StartDate, ContentViewCount }

    [XmlType(Namespace = "http://www.jallavik.com/CMS/")]
    public enum ContentListOrderBy { Title, DateCreated, DateModified, LastEditorLname, LastEditorFname, OrderOfTheIds, ContentViewCount, ContentRatingAverage }
}
