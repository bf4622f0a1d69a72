using System.Collections.Generic;
using Jallavik.Cms.Common;
using Jallavik.Cms.Mobile;
using static Jallavik.Cms.ObjectFactory;

namespace Jallavik.Cms.Framework.Device
{
    /// <summary>
    /// The DevicePreviewManager Class is an implementation object for handling all tasks associated with
    /// the management of DevicePreviews (CRUD and setting they active/inactive etc).
    /// </summary>
    public class DevicePreviewManager : CmsApi<DevicePreviewManager>
    {
        #region Properties
        /// <summary>
        /// Null until DevicePreviewService is first read.
        /// </summary>
        private IDevicePreviewManager devicePreviewService = null;

        /// <summary>
        /// Gets the Device Preview Manager instance.
        /// </summary>
        protected IDevicePreviewManager DevicePreviewService
        {
            get
            {
                if (devicePreviewService == null)
                {
                    // Created without RequestInformation, unlike the other services in this layer,
                    // so the request context from this class is not passed to it.
                    return (devicePreviewService = ObjectFactory.GetDevicePreviewManager());
                }
                return devicePreviewService;
            }
        }

        #endregion

        #region Constructors

        /// <summary>
        /// Default constructor for the DevicePreviewManager Class
        /// </summary>
        public DevicePreviewManager() : base() { }

        /// <summary>
        /// Alternative constructor for the DevicePreviewManager Class. Allows for setting the access mode to Administrator
        /// </summary>
        /// <param name="mode">ApiAccessMode value</param>
        public DevicePreviewManager(ApiAccessMode mode) : base(mode) { }

        #endregion

        #region APIs - CRUD

        /// <summary>
        /// Adds new Item
        /// </summary>
        /// <param name="preview">A DevicePreviewData object with the information needed for the creation of a new Item</param>
        /// <returns>Value of type DevicePreviewData containing information for the new Item</returns>
        public DevicePreviewData Add(DevicePreviewData preview)
        {
            // No error handling here; exceptions reach the caller unlogged.
            return DevicePreviewService.Add(preview);
        }

        /// <summary>
        /// Deletes an existing Item
        /// </summary>
        /// <param name="id">The ID of the item to be deleted</param>
        public void Delete(long id)
        {
            DevicePreviewService.Delete(id);
        }

        /// <summary>
        /// Returns a List of all Device Previews.
        /// </summary>
        public List<DevicePreviewData> GetAll()
        {
            // Returns every preview with no filter applied, whereas GetList(breakpointId) returns
            // only enabled previews for one breakpoint.
            return DevicePreviewService.GetAll();
        }

        /// <summary>
        /// Returns the Data for an existing Device Preview
        /// </summary>
        /// <param name="id">The ID of the item of which we wish to return the data</param>
        /// <returns>Value of type DevicePreviewData containing requisite details for an item</returns>
        public DevicePreviewData GetItem(long id)
        {
            return DevicePreviewService.GetItem(id);
        }

        /// <summary>
        /// Returns a collection of data for all existing Device Previews.
        /// </summary>
        /// <param name="criteria">A criteria object containing Filters and Order for querying the data.</param>
        /// <returns>A list of type DevicePreviewData containing requisite details for driving preview display in the Device Previewer.</returns>
        public List<DevicePreviewData> GetList(Criteria<DevicePreviewProperty> criteria)
        {
            // The criteria are passed as given; filters and order are applied by the service.
            return DevicePreviewService.GetList(criteria);
        }

        /// <summary>
        /// Returns a collection of enabled previews for the specified breakpoint.
        /// </summary>
        /// <param name="breakpointId">Id of the Device Breakpoint</param>
        /// <returns>A list of type DevicePreviewData containing all enabled previews for the given breakpoint</returns>
        public List<DevicePreviewData> GetList(long breakpointId)
        {
            // Per its summary, only enabled previews are returned for this breakpoint.
            return DevicePreviewService.GetList (breakpointId);
        }

        /// <summary>
        /// Returns a collection of previews for the specified breakpoint and template.
        /// </summary>
        /// <param name="breakpointId">Id of the Device Breakpoint</param>
        /// <param name="templateId">Id of the Device Preview Template</param>
        /// <returns>A list of type DevicePreviewData.</returns>
        public List<DevicePreviewData> GetList(long breakpointId, long templateId)
        {
            // Filters on both the breakpoint and the template.
            return DevicePreviewService.GetList(breakpointId, templateId);
        }

        /// <summary>
        /// Returns a list of device preview templates.
        /// </summary>
        public List<DevicePreviewTemplateData> GetTemplates()
        {
            return DevicePreviewService.GetTemplates();
        }

        /// <summary>
        /// Updates an existing Item
        /// </summary>
        /// <param name="preview">A DevicePreviewData object with the information needed for the update of the Item</param>
        /// <returns>DevicePreviewData object value</returns>
        public DevicePreviewData Update(DevicePreviewData preview)
        {
            // Full update from a data object; the overload below changes only the enabled flag.
            return DevicePreviewService.Update(preview);
        }

        /// <summary>
        /// Updates a Device Preview.
        /// </summary>
        /// <param name="id">The ID of the item to be updated</param>
        /// <param name="enablePreview">A bool value that allows one to Enable or Disable an item either as per default or in the context of one or more parent Frameworks.</param>
        /// <remarks>1. Setting the EnablePreview value for the overarching framework will cascade down to all child frameworks.
        /// Note that while a child framework may have the EnablePreviewed value set to false, upon toggling the value of the parent, children attributes will be
        /// automatically reset to match the overarching container (EnablePreview true or false).
        /// 2. To negate the setting of one or many child items in a framework override, please reset the id and isOverride values to 0 and false respectively. These values
        /// can be set to false directly from the user interface in the event we need to provide such an opportunity.</remarks>
        public void Update(long id, bool enablePreview)
        {
            // Per the remarks, changing a parent's flag cascades to and overrides its children's
            // flags.
            DevicePreviewService.Update(id, enablePreview);
        }
        #endregion
    }
}
