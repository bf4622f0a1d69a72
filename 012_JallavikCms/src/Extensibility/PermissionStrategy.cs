/*
 * Before and after hooks around permission changes. Add, update and delete all receive the full
 * PermissionData, delete included, rather than an id. Item inheritance and private setting hooks
 * receive an item id, a request-type string and an enable flag. Every body is empty.
 */
namespace Jallavik.Cms.Extensibility
{
    public abstract class PermissionStrategy : StrategyBase
    {
        public virtual void OnBeforeAddPermissionData(PermissionData data, CmsEventArgs eventArgs)
        {

        }

        public virtual void OnAfterAddPermissionData(PermissionData data, CmsEventArgs eventArgs)
        {

        }

        public virtual void OnBeforeUpdatePermissionData(PermissionData data, CmsEventArgs eventArgs)
        {

        }

        public virtual void OnAfterUpdatePermissionData(PermissionData data, CmsEventArgs eventArgs)
        {

        }

        public virtual void OnBeforeDeletePermissionData(PermissionData data, CmsEventArgs eventArgs)
        {

        }

        public virtual void OnAfterDeletePermissionData(PermissionData data, CmsEventArgs eventArgs)
        {

        }

        /// <summary>
        /// The base hook reads neither requestType nor enable; any meaning given to them belongs to
        /// an override.
        /// </summary>
        public virtual void OnBeforeUpdateItemInheritance(long itemId, string requestType, bool enable, CmsEventArgs eventArgs)
        {

        }

        public virtual void OnAfterUpdateItemInheritance(long itemId, string requestType, bool enable, CmsEventArgs eventArgs)
        {

        }

        public virtual void OnBeforeUpdatePrivateSetting(long itemId, string requestType, bool enable, CmsEventArgs eventArgs)
        {

        }

        public virtual void OnAfterUpdatePrivateSetting(long itemId, string requestType, bool enable, CmsEventArgs eventArgs)
        {

        }

        /// <summary>
        /// Protected, so only derived classes construct it.
        /// </summary>
        protected PermissionStrategy()
        {

        }
    }
}
