using Jallavik.Cms.Common;
using System;
using Microsoft.Practices.EnterpriseLibrary.Validation;
using Jallavik.Cms;

namespace Jallavik.Cms.Settings.Mobile
{
	/// <summary>
    /// Represents a TemplateToDeviceGroup record.
    /// </summary>
    [Serializable()]
    public class TemplateToDeviceGroupData : CmsData<TemplateToDeviceGroupData>
    {
        /// <summary>
        /// Gets or sets the TemplateId field.
        /// </summary>
        public long TemplateId { get; set; }

        /// <summary>
        /// Gets or sets the DeviceGroupID field.
        /// </summary>
        public long DeviceGroupID { get; set; }

        /// <summary>
        /// Gets or sets the TemplateFileName field.
        /// </summary>
        public string TemplateFileName { get; set; }

        /// <summary>
        /// Gets or sets the Enabled field.
        /// </summary>
        public bool Enabled { get; set; }
    }
}
