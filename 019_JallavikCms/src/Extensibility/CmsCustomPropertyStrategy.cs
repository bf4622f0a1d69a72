/*
 * After a custom property is updated or deleted, runs the base handler and then clears
 * "customProperty:{propertyId}". The language id passed on delete is not part of the key, so one
 * entry is cleared whichever language was removed.
 */
namespace Jallavik.Cms.Extensibility
{
    using Jallavik.Cms;
    using Jallavik.Cms.Extensibility;

    public class CmsCustomPropertyStrategy : CustomPropertyStrategy
    {
        public override void OnAfterDeleteCustomProperty(long propertyId, int languageId, CmsEventArgs eventArgs)
        {
            base.OnAfterDeleteCustomProperty(propertyId, languageId, eventArgs);
            Context.Cache.Invalidate("customProperty:" + propertyId);
        }

        public override void OnAfterUpdateCustomProperty(Common.CustomPropertyData data, CmsEventArgs eventArgs)
        {
            base.OnAfterUpdateCustomProperty(data, eventArgs);
            Context.Cache.Invalidate("customProperty:" + data.PropertyId);
        }
    }
}
