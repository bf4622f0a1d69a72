/*
 * Gathers one site's directory, web path and physical path, together with a list of per-service
 * settings, so XmlSerializer can write them under a siteSpecificConfig root. The three strings
 * become attributes. The list becomes a serviceConfigList element holding one serviceConfigItem
 * per entry.
 */
using System.Collections.Generic;
using System.Xml.Serialization;

namespace Jallavik.FileSync.Common.DataConfiguration
{
    using System;

    /// <summary>
    /// Simple container class used in contruction of the ekfilesync.config file (for CMS Integration).
    /// </summary>
   [Serializable, XmlRoot(ElementName = "siteSpecificConfig")]
    public class SiteSpecificConfig
    {
        /// <summary>
        /// Starting the strings at empty rather than null makes a fresh instance write all three
        /// attributes, because XmlSerializer leaves out attributes whose value is null.
        /// </summary>
        public SiteSpecificConfig()
        {
            _siteDir = string.Empty;
            _sitePath = string.Empty;
            _sitePhysicalPath = string.Empty;
            // 8 is only a starting capacity; the list grows past it as items are added.
            _configData = new List<ServiceSpecificConfigData>(8);
        }

      [XmlAttribute(AttributeName = "siteDir")]
        public string SiteDirectory
        {
            get
            {
                return _siteDir;
            }
            set
            {
                _siteDir = value;
            }
        }

      [XmlAttribute(AttributeName = "sitePath")]
        public string SitePath
        {
            get
            {
                return _sitePath;
            }
            set
            {
                _sitePath = value;
            }
        }

      [XmlAttribute(AttributeName = "sitePhysicalPath")]
        public string SitePhysicalPath
        {
            get
            {
                return _sitePhysicalPath;
            }
            set
            {
                _sitePhysicalPath = value;
            }
        }

      [XmlArrayItem(ElementName = "serviceConfigItem"), XmlArray(ElementName = "serviceConfigList")]
        public List<ServiceSpecificConfigData> ServiceDataList
        {
            get
            {
                return _configData;
            }
            // The setter replaces the whole list and accepts null.
            set
            {
                _configData = value;
            }
        }

        private string _siteDir;
        private string _sitePath;
        private string _sitePhysicalPath;
        private List<ServiceSpecificConfigData> _configData;
    }
}
