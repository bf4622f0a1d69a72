/*
 * Checks that CmsDeviceConfiguration answers with an empty template when the requested device
 * model is empty or Unknown.
 */
using Jallavik.Cms.Common;
using Jallavik.Cms.Device;
using Xunit;

namespace Jallavik.Cms.BusinessObjects.Tests
{
    public class DevicesTests
    {
        [Fact]
        public void AnUnknownDeviceGetsNoDeviceTemplate()
        {
            // Both calls share the URL, operating system and device type, so only the model
            // argument differs between them.
            var devices = new CmsDeviceConfiguration(TestRequestInfo.Request());

            // No device model, or the unknown one, is answered without a lookup.
            Assert.Equal(string.Empty, devices.GetDeviceTemplate("/page.aspx?id=5", string.Empty, "Android", "Phone"));
            Assert.Equal(string.Empty, devices.GetDeviceTemplate("/page.aspx?id=5", EkEnumeration.DefaultDeviceModels.Unknown.ToString(), "Android", "Phone"));
        }
    }
}
