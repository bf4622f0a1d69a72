/*
 * After a flag is updated or deleted, runs the base handler and then clears "flag:{id}", keyed by
 * the deleted id or the updated flag's Id.
 */
namespace Jallavik.Cms.Extensibility
{
    using Jallavik.Cms;
    using Jallavik.Cms.Extensibility;

    public class CmsFlagStrategy : FlagStrategy
    {
        public override void OnAfterDeleteFlag(long Id, CmsEventArgs eventArgs)
        {
            base.OnAfterDeleteFlag(Id, eventArgs);
            Context.Cache.Invalidate("flag:" + Id);
        }

        public override void OnAfterUpdateFlag(ObjectFlagData flagData, CmsEventArgs eventArgs)
        {
            base.OnAfterUpdateFlag(flagData, eventArgs);
            Context.Cache.Invalidate("flag:" + flagData.Id);
        }
    }
}
