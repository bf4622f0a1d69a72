// Stand-in for Net.SourceForge.WURFL.dll (the device database behind the site's device detection); see
// the README's stand-ins.
using System;
using System.Collections.Generic;
using Jallavik.Cms.Common;
using Jallavik.Cms.Mobile;
using UAParser;

namespace Net.SourceForge.WURFL
{
    /// <summary>
    /// Device detection without the device database: GetDeviceInfo reads the user agent with UAParser.
    /// A browser on no device (a desktop computer) is the DesktopComputer model; a device gives its
    /// brand, model and operating system, and its type is that of the default device models
    /// (MobilePhone, or DesktopComputer). Screen and image sizes are not known.
    /// </summary>
    public class DeviceInfoProvider : IDeviceInfoProvider
    {
        private static readonly Parser UserAgents = Parser.GetDefault();

        public EkDeviceInfo GetDeviceInfo(string userAgent)
        {
            ClientInfo client = UserAgents.Parse(userAgent ?? string.Empty);
            bool isDevice = client.Device.Family != "Other" && !client.Device.IsSpider;
            var info = new EkDeviceInfo
            {
                DeviceUserAgent = userAgent ?? string.Empty,
                DeviceOs = client.OS.Family == "Other" ? string.Empty : client.OS.Family,
                DeviceBrandName = isDevice ? client.Device.Brand ?? string.Empty : string.Empty,
                DeviceModel = isDevice ? client.Device.Model ?? client.Device.Family : EkEnumeration.DefaultDeviceModels.DesktopComputer.ToString(),
                DeviceType = ((int)(isDevice ? EkEnumeration.DefaultDeviceModels.MobilePhone : EkEnumeration.DefaultDeviceModels.DesktopComputer)).ToString(),
            };
            info.DeviceName = (info.DeviceModel + " " + info.DeviceOs).Trim();
            return info;
        }

        public List<EkDeviceInfo> SearchForDevices(string searchTerm)
        {
            throw new NotSupportedException("No device database is here to search.");
        }

        public List<string> GetAvaliableOs()
        {
            throw new NotSupportedException("No device database is here to list.");
        }

        public EkDeviceInfo GetDeviceInfoByModel(string modelName)
        {
            throw new NotSupportedException("No device database is here to look up.");
        }
    }
}
