namespace Jallavik.WindowsServices.Core.ContentService
{
    /// <summary>
    /// Completes the service reference: the content item of a forum reply set (ForumContentReturn).
    /// Its members are not read by any caller here, so none are declared.
    /// </summary>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.233")]
    [System.SerializableAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="http://www.jallavik.com/webservices/")]
    public class ContentData {
    }
}
