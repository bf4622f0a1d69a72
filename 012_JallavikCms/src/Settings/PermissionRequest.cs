/*
 * Carries one permission query: the user, the item type and id, and the kind of request.
 */
using System;

namespace Jallavik.Cms.Settings
{
    [Serializable]
    public class PermissionRequest
    {
        #region Public properties

        public Int64 UserId { get; set; }

        public ItemType ItemType { get; set; }

        public Int64 ItemId { get; set; }

        public PermissionRequestType RequestType { get; set; }

        #endregion 
    }
}
