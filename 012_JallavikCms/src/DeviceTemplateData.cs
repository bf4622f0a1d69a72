using System;
using System.Xml.Serialization;
using System.IO;
using Jallavik.Cms.Workarea.Framework.Attributes;

namespace Jallavik.Cms
{
    /// <summary>
    /// Device Template Data
    /// </summary>
    [Serializable]
    public class DeviceTemplateData
    {
        /// <summary>
        /// TemplateId associated with Device DeviceId
        /// </summary>
        private long m_longTemplateId = 0;
        /// <summary>
        /// Template Filename
        /// </summary>
        private string m_strTemplateFileName = "";
        /// <summary>
        /// Device a template is associated with.
        /// </summary>
        private long m_longDeviceId = 0;
        /// <summary>
        /// If Device a template is associated with is enabled.
        /// </summary>
        private bool m_isEnabled = false;

        /// <summary>
        /// Template ID
        /// </summary>
        public long TemplateId
        {
            // Template and device ids default to 0 and the file name to empty, so a new instance
            // describes no template.
            get { return m_longTemplateId; }
            set { m_longTemplateId = value; }
        }
        /// <summary>
        /// Template File Name 
        /// </summary>
        public string FileName
        {
            get { return m_strTemplateFileName; }
            set { m_strTemplateFileName = value; }
        }
        /// <summary>
        /// Device Id
        /// </summary>
        public long DeviceId
        {
            get { return m_longDeviceId; }
            set { m_longDeviceId = value; }
        }
        /// <summary>
        /// Is Device Enabled
        /// </summary>
        public bool IsEnabled
        {
            // False by default; this reports whether the associated device is enabled, not the
            // template itself.
            get { return m_isEnabled; }
            set { m_isEnabled = value; }
        }
    }   //End DeviceTemplateData
}   //End Jallavik.Cms
