using Jallavik.Cms;
using Jallavik.Cms.Common;
using Microsoft.Practices.EnterpriseLibrary.Validation;
using System;

namespace Jallavik.Cms.Settings.Mobile
{
    [Serializable()]
    public class DeviceBreakpointData : CmsData<DeviceBreakpointData>
    {
        /// <summary>
        /// This override only forwards to base.Id, so it changes neither storage nor behaviour.
        /// </summary>
        public override long Id
        {
            get
            {
                return base.Id;
            }

            set
            {
                base.Id = value;
            }
        }

        /// <summary>
        /// The Device Breakpoint unique name
        /// </summary>
        public string Name { get; set; }

        /// <summary>
        /// FileLabel, Width and Height are the breakpoint's own values. They are separate from the
        /// resized image values held in AdaptiveImageData.
        /// </summary>
        public string FileLabel { get; set; }

        /// <summary>
        /// The Device Breakpoint description
        /// </summary>
        public string Description { get; set; }

        public int Width { get; set; }

        public int Height { get; set; }

        /// <summary>
        /// This can be null, because nothing here creates it.
        /// </summary>
        public DeviceBreakpointImageSizeData AdaptiveImageData { get; set; }
    }

    [Serializable]
    public class DeviceBreakpointImageSizeData
    {
        /// <summary>
        /// Gets or sets the value indicating whether adaptive image sizing is enabled.
        /// </summary>
        public bool Enabled { get; set; }

        /// <summary>
        /// Gets or sets the width of the resized image.
        /// </summary>
        public int Width { get; set; }

        /// <summary>
        /// Gets or sets the height of the resized image.
        /// </summary>
        public int Height { get; set; }

        /// <summary>
        /// Gets or sets the file label to append to the URL.
        /// </summary>
        public string FileLabel { get; set; }
    }
}
