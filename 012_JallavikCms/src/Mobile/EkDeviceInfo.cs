namespace Jallavik.Cms.Mobile
{
    using System;

    /// <summary>
    /// Used for a mobile device, when we get the information from device wurfl xml.
    /// </summary>
    [Serializable]
    public class EkDeviceInfo
    {
        /// <summary>
        /// Initializes a new instance of the EkDeviceInfo class.
        /// </summary>
        public EkDeviceInfo()
        {
            // Every string starts empty rather than null, so callers can compare without null
            // checks. DeviceName is left out and stays null until set. SupportOrientation starts
            // false.
            this.DeviceModel = string.Empty;
            this.DeviceOs = string.Empty;
            this.DeviceType = string.Empty;
            // The resolution and image sizes are held as text, such as "320". An empty string
            // means the size is not known, and numeric use needs parsing first.
            this.DeviceResWidth = string.Empty;
            this.DeviceResHeight = string.Empty;
            this.DeviceImageWidth = string.Empty;
            this.DeviceImageHeight = string.Empty;
            this.DeviceBrandName = string.Empty;
            this.DeviceUserAgent = string.Empty;
            this.DeviceID = string.Empty;
        }

        /// <summary>
        /// Gets or sets the device model. Ex. "iPhone 3GS"
        /// </summary>
        public string DeviceModel { get; set; }

        /// <summary>
        /// Gets or sets the device os name. Ex. "iPhone OS"
        /// </summary>
        public string DeviceOs { get; set; }

        /// <summary>
        /// Gets or sets the device's type.
        /// </summary>
        public string DeviceType { get; set; }

        /// <summary>
        /// Gets or sets the disply screen's width in pix. Ex. 320.
        /// </summary>
        public string DeviceResWidth { get; set; }

        /// <summary>
        /// Gets or sets the display screen's height in pix. Ex. 480.
        /// </summary>
        public string DeviceResHeight { get; set; }

        /// <summary>
        /// Gets or sets the display image's rendering width.
        /// </summary>
        public string DeviceImageWidth { get; set; }

        /// <summary>
        /// Gets or sets the display image's rendering height.
        /// </summary>
        public string DeviceImageHeight { get; set; }

        /// <summary>
        /// Gets or sets the device's vendor name. Ex. "Apple",
        /// </summary>
        public string DeviceBrandName { get; set; }

        /// <summary>
        /// Gets or sets the device's user agent.
        /// </summary>
        public string DeviceUserAgent { get; set; }

        /// <summary>
        /// Gets or sets the device's id. This is used for wurfl.xml tag DeviceID.
        /// </summary>
        public string DeviceID { get; set; }

        /// <summary>
        /// Gets or sets a value indicating whether current device will rotation and render width and height or not.
        /// </summary>
        public bool SupportOrientation { get; set; }

        /// <summary>
        /// Gets or sets a friendly named based on the device model and operating system.
        /// May be null if model and operating system are null.
        /// </summary>
        public string DeviceName { get; set; }
    }
}
