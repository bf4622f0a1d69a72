/*
 * Declares empty Before and After hooks for adding, deleting and updating an object flag, each
 * taking a CmsEventArgs. No constructor is declared, so the compiler supplies a protected
 * parameterless one.
 */
using Jallavik.Cms.Common;
using Jallavik.Cms.Extensibility;


namespace Jallavik.Cms.Extensibility
{
    /// <summary>
    /// Handles Jallavik CMS Flag events for strategies
    /// </summary>
    public abstract class FlagStrategy : StrategyBase
    {
        public virtual void OnBeforeAddFlag(ObjectFlagData flagData,  CmsEventArgs eventArgs) { }
        public virtual void OnAfterAddFlag(ObjectFlagData flagData, CmsEventArgs eventArgs) { }

        /// <summary>
        /// Delete hooks get only the flag id, not an ObjectFlagData.
        /// </summary>
        public virtual void OnBeforeDeleteFlag(long Id, CmsEventArgs eventArgs) { }
        public virtual void OnAfterDeleteFlag(long Id, CmsEventArgs eventArgs) { }

        public virtual void OnBeforeUpdateFlag(ObjectFlagData flagData, CmsEventArgs eventArgs) { }
        public virtual void OnAfterUpdateFlag(ObjectFlagData flagData, CmsEventArgs eventArgs) { }
    }
}
