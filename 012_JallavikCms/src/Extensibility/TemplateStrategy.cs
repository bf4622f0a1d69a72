/*
 * Before and after hooks for adding, updating and deleting templates. Add and update receive
 * TemplateData, while delete receives only the id. Every body is empty.
 */
using Jallavik.Cms;
using Jallavik.Cms.Exceptions;
using Jallavik.Cms.Framework;

namespace Jallavik.Cms.Extensibility
{
    /// <summary>
    /// Abstract with only virtual members, so a subclass may override none of them and still
    /// compile.
    /// </summary>
    public abstract class TemplateStrategy : StrategyBase
    {
        public TemplateStrategy()
        { }

        /// <param name="TemplateData">TemplateData</param>
        public virtual void OnBeforeAddTemplate(TemplateData TemplateData, CmsEventArgs eventArgs)
        { }

        /// <param name="TemplateData">TemplateData</param>
        public virtual void OnAfterAddTemplate(TemplateData TemplateData, CmsEventArgs eventArgs)
        { }

        /// <param name="Id">Id</param>
        public virtual void OnBeforeDeleteTemplate(long Id, CmsEventArgs eventArgs)
        { }

        public virtual void OnAfterDeleteTemplate(long Id, CmsEventArgs eventArgs)
        { }

        /// <summary>
        /// The update hooks pass the whole TemplateData object, not a list of changed fields.
        /// </summary>
        public virtual void OnBeforeUpdateTemplate(TemplateData TemplateData, CmsEventArgs eventArgs)
        { }

        public virtual void OnAfterUpdateTemplate(TemplateData TemplateData, CmsEventArgs eventArgs)
        { }
    }
}
