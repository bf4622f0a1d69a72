namespace Jallavik.Cms.ObjectStrategies.Implementations.XmlConfiguration
{
    using System.Web;
    using System.Web.Security;
    using System.Web.UI;
    using System.Web.UI.WebControls;
    using System.Web.UI.WebControls.WebParts;
    using System.Web.UI.HtmlControls;

    using Jallavik.Cms;
    using Jallavik.Cms.Instrumentation;
    using Jallavik.Cms.Extensibility;

    /// <summary>
    /// Clears the cached configuration entry after an XML configuration is updated or deleted.
    /// </summary>
    public class CmsXmlConfigurationStrategy : XmlConfigurationStrategy
    {
        public override void OnAfterUpdateXmlConfiguration(XmlConfigData data, CmsEventArgs eventArgs)
        {
            base.OnAfterUpdateXmlConfiguration(data, eventArgs);
            Context.Cache.Invalidate("smartformconfiguration:" + data.Id);
        }

        public override void OnAfterDeleteXmlConfiguration(long id, CmsEventArgs eventArgs)
        {
            base.OnAfterDeleteXmlConfiguration(id, eventArgs);
            // This key has a single colon, like the one used on update, so the two
            // handlers clear the same key.
            Context.Cache.Invalidate("smartformconfiguration:" + id);
        }
    }
}
