/*
 * Hooks that fire only after XML configuration changes: delete gets the id, while publish, update
 * and index update get the XmlConfigData. There are no before hooks here, and every body is empty.
 */
using Jallavik.Cms;
using Jallavik.Cms.Exceptions;
using Jallavik.Cms.Framework;

namespace Jallavik.Cms.Extensibility
{
    public abstract class XmlConfigurationStrategy : StrategyBase
    {
        public virtual void OnAfterDeleteXmlConfiguration(long id, CmsEventArgs eventArgs)
        { }

        public virtual void OnAfterPublishXmlConfiguration(XmlConfigData data, CmsEventArgs eventArgs)
        { }

        public virtual void OnAfterUpdateXmlConfiguration(XmlConfigData data, CmsEventArgs eventArgs)
        { }

        public virtual void OnAfterUpdateXmlIndex(XmlConfigData data, CmsEventArgs eventArgs)
        { }

        protected XmlConfigurationStrategy()
        { }
    }
}
