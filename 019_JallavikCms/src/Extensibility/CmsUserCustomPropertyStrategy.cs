/*
 * After a user custom property is updated or deleted, runs the base handler and then clears
 * "userCustomProperty:{id}". The key uses the deleted id or the ID property of the updated data.
 */
namespace Jallavik.Cms.Extensibility
{
    using Jallavik.Cms;
    using Jallavik.Cms.Extensibility;

    public class CmsUserCustomPropertyStrategy : UserCustomPropertyStrategy
    {
        public override void OnAfterDeleteUserCustomProperty(long id, CmsEventArgs eventArgs)
        {
            base.OnAfterDeleteUserCustomProperty(id, eventArgs);
            Context.Cache.Invalidate("userCustomProperty:" + id);
        }

        public override void OnAfterUpdateUserCustomProperty(UserCustomPropertyData userCustomPropertyData, CmsEventArgs eventArgs)
        {
            base.OnAfterUpdateUserCustomProperty(userCustomPropertyData, eventArgs);
            Context.Cache.Invalidate("userCustomProperty:" + userCustomPropertyData.ID);
        }
    }
}
