/*
 * Supplies a fixed catalogue of six device previews. Bootstrapper registers this class in Unity as
 * the IDevicePreviewService that DevicePreviewsController receives, so whatever GetAll builds is
 * exactly what the DevicePreviews API returns. No state is kept between calls.
 */
using System.Collections.Generic;

namespace Jallavik.Cms.UX.Site.Web.Mocks.DevicePreview
{
    public class MockDevicePreviewService : IDevicePreviewService
    {
        /// <summary>
        /// Builds the list anew on every call from object initializers, so each caller gets its own
        /// instances and can modify or reorder them without affecting later requests; the order
        /// written here is the order the API returns.
        /// </summary>
        public List<Jallavik.Cms.UX.Site.DevicePreview> GetAll()
        {
            // The two RIM entries share every size and both image paths and differ only in Model
            // and HasLandscape, and the Jallavik generic entry repeats the iPhone 4S sizes exactly
            // (744px by 384px device, 477px by 318px screen, offsets 134px and 33px), so changing
            // one of these entries without its twin makes them diverge.
            return new List<Jallavik.Cms.UX.Site.DevicePreview> {
                new Jallavik.Cms.UX.Site.DevicePreview {
                    // Every size field is a string carrying the px unit rather than a number, so a
                    // consumer needing numbers must strip the unit; image URLs are site-rooted
                    // paths under /Mocks/DevicePreview/img, with a large ImageUrl and a small
                    // ThumbnailUrl per device, and the generic entry pairs an SVG image with a PNG
                    // thumbnail.
                    BrandName = "Nokia",
                    DeviceHeight = "808px",
                    DeviceWidth = "428px",
                    HasLandscape = true,
                    ImageUrl = "/Mocks/DevicePreview/img/nokia-lumia-900-for-att-black-lg.png",
                    Model = "Lumia 900",
                    OffsetHeight = "106px",
                    OffsetWidth = "35px",
                    ScreenHeight = "606px",
                    ScreenWidth = "358px",
                    ThumbnailUrl = "/Mocks/DevicePreview/img/nokia-lumia-900-for-att-black-sm.png"
                },
                new Jallavik.Cms.UX.Site.DevicePreview {
                    BrandName = "Apple",
                    DeviceHeight = "744px",
                    DeviceWidth = "384px",
                    HasLandscape = true,
                    ImageUrl = "/Mocks/DevicePreview/img/iPhone4S-lg.png",
                    Model = "iPhone 4S",
                    OffsetHeight = "134px",
                    OffsetWidth = "33px",
                    ScreenHeight = "477px",
                    ScreenWidth = "318px",
                    ThumbnailUrl = "/Mocks/DevicePreview/img/iPhone4S-sm.png"
                },
                new Jallavik.Cms.UX.Site.DevicePreview {
                    BrandName = "Apple",
                    DeviceHeight = "1255px",
                    DeviceWidth = "968px",
                    HasLandscape = true,
                    ImageUrl = "/Mocks/DevicePreview/img/iPad3Retina-lg.png",
                    Model = "iPad with Retina Display",
                    OffsetHeight = "116px",
                    OffsetWidth = "100px",
                    ScreenHeight = "1024px",
                    ScreenWidth = "768px",
                    ThumbnailUrl = "/Mocks/DevicePreview/img/iPad3Retina-sm.png"
                },
                new Jallavik.Cms.UX.Site.DevicePreview {
                    BrandName = "RIM",
                    DeviceHeight = "655px",
                    DeviceWidth = "368px",
                    HasLandscape = false,
                    ImageUrl = "/Mocks/DevicePreview/img/Curve_9350-9360-9370-lg.png",
                    Model = "BlackBerry Curve 9370",
                    OffsetHeight = "113px",
                    OffsetWidth = "26px",
                    ScreenHeight = "237px",
                    ScreenWidth = "316px",
                    ThumbnailUrl = "/Mocks/DevicePreview/img/Curve_9350-9360-9370-sm.png"
                },
                new Jallavik.Cms.UX.Site.DevicePreview {
                    BrandName = "RIM",
                    DeviceHeight = "655px",
                    DeviceWidth = "368px",
                    HasLandscape = true,
                    ImageUrl = "/Mocks/DevicePreview/img/Curve_9350-9360-9370-lg.png",
                    Model = "Rotating Curve 9370",
                    OffsetHeight = "113px",
                    OffsetWidth = "26px",
                    ScreenHeight = "237px",
                    ScreenWidth = "316px",
                    ThumbnailUrl = "/Mocks/DevicePreview/img/Curve_9350-9360-9370-sm.png"
                },
                new Jallavik.Cms.UX.Site.DevicePreview {
                    BrandName = "Jallavik",
                    DeviceHeight = "744px",
                    DeviceWidth = "384px",
                    HasLandscape = true,
                    ImageUrl = "/Mocks/DevicePreview/img/generic-lg.svg",
                    Model = "Generic Smartphones",
                    OffsetHeight = "134px",
                    OffsetWidth = "33px",
                    ScreenHeight = "477px",
                    ScreenWidth = "318px",
                    ThumbnailUrl = "/Mocks/DevicePreview/img/generic-sm.png"
                }
            };
        }
    }
}
