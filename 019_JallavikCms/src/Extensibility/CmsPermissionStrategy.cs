/*
 * Drops the cached "permission:" entry for a permission's Id after the base delete or update hook
 * returns normally, so later reads reload it.
 */
namespace Jallavik.Cms.Extensibility
{
    using Jallavik.Cms.Common;

    /// <summary>
    /// CmsPermissionStrategy
    /// </summary>
    public class CmsPermissionStrategy : PermissionStrategy
    {
        /// <summary>
        /// OnAfterDeletePermissionData
        /// </summary>
        /// <param name="data">PermissionData</param>
        /// <param name="eventArgs">CmsEventArgs</param>
        public override void OnAfterDeletePermissionData(PermissionData data, CmsEventArgs eventArgs)
        {
            base.OnAfterDeletePermissionData(data, eventArgs);
            // Delete receives the whole PermissionData, so both hooks key off data.Id; for Id 7
            // the key is "permission:7".
            Context.Cache.Invalidate("permission:" + data.Id);
        }

        /// <summary>
        /// OnAfterUpdatePermissionData
        /// </summary>
        /// <param name="data">PermissionData</param>
        /// <param name="eventArgs">CmsEventArgs</param>
        public override void OnAfterUpdatePermissionData(PermissionData data, CmsEventArgs eventArgs)
        {
            base.OnAfterUpdatePermissionData(data, eventArgs);
            Context.Cache.Invalidate("permission:" + data.Id);
        }

    }
}
