/*
 * Answers GET requests for device previews by returning the list from the IDevicePreviewService
 * given to its constructor, which Bootstrapper maps in Unity to MockDevicePreviewService.
 */
using System.Collections.Generic;
using System.Web.Http;

namespace Jallavik.Cms.UX.Site.Web.Controllers
{
    public class DevicePreviewsController : ApiController
    {
        private IDevicePreviewService devicePreviews;

        public DevicePreviewsController(IDevicePreviewService devicePreviewService)
        {
            devicePreviews = devicePreviewService;
        }

        // GET /api/ux/site/DevicePreviews
        public List<Jallavik.Cms.UX.Site.DevicePreview> Get()
        {
            return devicePreviews.GetAll();
        }
    }
}
