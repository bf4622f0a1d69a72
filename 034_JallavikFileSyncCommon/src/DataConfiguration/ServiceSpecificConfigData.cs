/*
 * Holds one service's settings for one site and is shaped for XmlSerializer. Class name, enabled
 * flag, interval, server count and absolute time are written as XML attributes. ServerID,
 * Database, UniqueId and SiteId carry no attribute and are written as elements. The timer, section
 * name, paths, versions and services list are runtime-only and ignored. SiteURL is derived from
 * SitePath on each read rather than stored.
 */
using System;
using System.Xml.Serialization;


namespace Jallavik.FileSync.Common.DataConfiguration
{
    [Serializable]
    public class ServiceSpecificConfigData
    {
        #region Data members

        private string _className;
        private bool _enabled;
        private int _interval;
        private int _serverCount;
        private string _absoluteTime;
        private JallavikServicesTimer _timer;
        /// <summary>
        /// Backing field for the SectionName property.
        /// </summary>
        private string _confDir;
        private string _sitePath;

        private string _serverID;
        private string _database;
        private string _services;

        private string _webconfigSitePath;
        private string _version;
        private string _versionInstallBuild;
        private string _uniqueId;
        private string _siteId;

        #endregion

        #region Ctor/Dtor

        /// <summary>
        /// Parameterless form needed by XmlSerializer. It starts every string as empty and
        /// AbsoluteTime as 'NotSupported', so deserialized objects that lack those values keep
        /// these defaults.
        /// </summary>
        public ServiceSpecificConfigData()
        {
            _className = "";
            _enabled = false;
            _interval = 0;
            _serverCount = 0;
            _absoluteTime = "NotSupported";
            _timer = null;
            _confDir = "";
            _sitePath = "";

            _serverID = "";
            _database = "";
            _services = "";

            _webconfigSitePath = "";
            _version = "";
            _versionInstallBuild = "";
            _siteId = "";
            _uniqueId = "";
        }

        /// <summary>
        /// Does not chain to the parameterless constructor, so every other string field stays null
        /// and AbsoluteTime is null rather than 'NotSupported'. Callers must set those properties
        /// before reading them or handle null.
        /// </summary>
        public ServiceSpecificConfigData(string serviceClass, bool enabled, int interval)
        {
            _className = serviceClass;
            _enabled = enabled;
            _interval = interval;
        }

        #endregion

        #region Public Properties

        [XmlAttribute(AttributeName="className")]
        public string ClassName
        {
            get { return _className; }
            set { _className = value; }
        }

        [XmlAttribute(AttributeName = "enabled")]
        public bool Enabled
        {
            get { return _enabled; }
            set { _enabled = value; }
        }

        [XmlAttribute(AttributeName = "interval")]
        public int Interval
        {
            get { return _interval; }
            set { _interval = value; }
        }

        [XmlAttribute(AttributeName = "serverCount")]
        public int ServerCount
        {
            get { return _serverCount; }
            set { _serverCount = value; }
        }

        [XmlAttribute(AttributeName = "absoluteTime")]
        public string AbsoluteTime
        {
            get { return _absoluteTime; }
            set { _absoluteTime = value; }
        }

        [XmlIgnore]
        public JallavikServicesTimer Timer
        {
            get { return _timer; }
            set { _timer = value; }
        }

        [XmlIgnore]
        public string SectionName
        {
            get { return _confDir; }
            set { _confDir = value; }
        }

        public string ServerID
        {
            get { return _serverID; }
            set { _serverID = value; }
        }

        [XmlIgnore]
        public string SitePath
        {
            get { return _sitePath; }
            set { _sitePath = value; }
        }

        [XmlIgnore]
        public string WebSitePath
        {
            get { return _webconfigSitePath; }
            set { _webconfigSitePath = value; }
        }

        [XmlIgnore]
        public string SiteURL
        {
            get
            {
                string sitePath = "";
                string[] strTemp = SitePath.Replace("http://", "").Replace("https://", "").Split('/');
                if (strTemp.Length > 0)
                {
                    sitePath = strTemp[0];
                }
                return sitePath;
            }
        }

        [XmlIgnore]
        public string Version
        {
            get { return _version; }
            set { _version = value; }
        }

        [XmlIgnore]
        public string VersionInstallBuild
        {
            get { return _versionInstallBuild; }
            set { _versionInstallBuild = value; }
        }

        public string Database
        {
            get { return _database; }
            set { _database = value; }
        }
        
        public string UniqueId
        {
            get { return _uniqueId; }
            set { _uniqueId = value; }
        }

        public string SiteId
        {
            get { return _siteId; }
            set { _siteId = value; }
        }

        [XmlIgnore]
        public string Services
        {
            get { return _services; }
            set { _services = value; }
        }

        #endregion

        /// <summary>
        /// The display text is the service class name only, so two instances for different sites
        /// with the same class print the same.
        /// </summary>
        public override string ToString()
        {
            return ClassName;
        }
    }
}
