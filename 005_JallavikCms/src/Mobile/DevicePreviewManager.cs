namespace Jallavik.Cms.Mobile {
    using System.Collections.Generic;

    using Jallavik.Cms.Common;
    using Jallavik.Cms.Interfaces.Context;

    /// <summary>
    /// A service class for managing device preview built into CMS.
    /// </summary>
    public partial class DevicePreviewManager : CmsBusinessObject, IDevicePreviewManager {
        /// <summary>
        /// Retrieves the list of devices that are supported by device preview.
        /// </summary>
        /// <returns>A list of device templates.</returns>
        public List<DevicePreviewTemplateData> GetTemplates() {
            // Templates are returned as read, and their image paths are not resolved here.
            return Devices.GetDevicePreviewTemplates();
        }

        /// <summary>
        /// Updates the indidual device setting.
        /// </summary>
        /// <param name="id">The ID of the device to update.</param>
        /// <param name="enablePreview">The boolean setting for device preview, true or false.</param>
        public void Update(long id, bool enablePreview) {
            // The stored record is updated first. The cached entry below only mirrors the new flag
            // for the current user.
            Devices.UpdateDevicePreview(id, enablePreview);

            try {
                if (id == -20000) {
                    var bonus = System.Web.HttpContext.Current.Cache["BonusDevicePreviewData:" + System.Web.HttpContext.Current.Request.Cookies["ecm"]["user_id"]] as DevicePreviewData;
                    if (bonus != null) {
                        bonus.EnabledPreview = enablePreview;
                    }
                }
            } catch {

            }
            
        }

        /// <summary>
        /// Saves the record and returns the same object. Paths are tokenized for storage, then
        /// resolved back to virtual paths so the caller gets usable paths. Id holds the value
        /// written back by the save.
        /// </summary>
        public DevicePreviewData Update(DevicePreviewData preview) {
            // Tokenizing must come before the save so that stored paths do not depend on the
            // current site context. Resolving afterwards undoes it for the caller.
            TokenizePaths(preview);

            Devices.UpdateDevicePreview(preview);

            ResolveContextTokens(preview);

            return preview;
        }

        /// <summary>
        /// Replaces context tokens with their rresolved values.
        /// </summary>
        /// <param name="device">The data to resolve.</param>
        private void ResolveContextTokens(DevicePreviewData device) {
            device.ImagePath = Context.VirtualPath(device.ImagePath);
            device.ThumbnailPath = Context.VirtualPath(device.ThumbnailPath);
        }
        /// <summary>
        /// Replaces resolved paths with their context tokens.
        /// </summary>
        /// <param name="device">The data to tokenize.</param>
        private void TokenizePaths(DevicePreviewData device) {
            device.ImagePath = Context.TokenizePath(device.ImagePath);
            device.ThumbnailPath = Context.TokenizePath(device.ThumbnailPath);
        }
    }
}
