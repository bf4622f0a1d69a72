using System.Web;
using System.Xml.Serialization;

namespace Jallavik.ASM.BrameRia
{
    /// <summary>
    /// Folder settings serialized to XML under the element names in the attributes.
    /// </summary>
    public class FolderInformation
    {
        private long id;
        private long parent;
        private string name;
        private string description;
        private string template; 
        private string stylesheet;
        private bool xmlInherited;
        bool publishPdfActive;
        private string path;
        private string xmlConfiguration;
        bool publishHtmlActive;
        private bool inheritFlag;
        private bool inheritAlias;
        private bool iscontentSearchable;
        private bool iscontentSearchableInherited;
        private int displaySettings;
        private long displaySettingsInheritedFrom;
        private bool isDisplaySettingsInherited;
        string folderCfldAssignments;

        /// <summary>
        /// folder information constructor
        /// </summary>
        public FolderInformation()
        {
            // A new object has id -1 and empty text fields. Every inheritance flag is true except
            // InheritAlias, and content is searchable by default.
            this.id = -1;
            this.parent = 0;
            this.name = "";
            this.description = "";
            this.template = "";
            this.stylesheet = "";
            this.xmlInherited = true; 
            this.publishPdfActive = false;
            this.path = "";
            this.xmlConfiguration = "";
            this.publishHtmlActive = false;
            this.inheritFlag = true;
            this.inheritAlias = false;
            this.iscontentSearchable = true;
            this.iscontentSearchableInherited = true;
            this.displaySettings = 0;
            this.displaySettingsInheritedFrom = 0;
            this.isDisplaySettingsInherited = true;
            this.folderCfldAssignments = "";
        }

        /// <summary>
        /// Get/Set the folder ID
        /// </summary>
        [XmlElement("ID")]
        public long Id
        {
            get { return (this.id); }
            set { this.id = value; }
        }

        /// <summary>
        /// Get/Set the parent ID
        /// </summary>
        [XmlElement("Parent")]
        public long Parent
        {
            get { return (this.parent); }
            set { this.parent = value; }
        }

        /// <summary>
        /// Get/Set the name of the folder
        /// </summary>
        [XmlElement("Name")]
        public string Name
        {
            get { return (this.name); }
            set { this.name = value; }
        }

        /// <summary>
        /// Get/Set the folder's description
        /// </summary>
        [XmlElement("Description")]
        public string Description
        {
            get { return (this.description); }
            set { this.description = value; }
        }
  
        /// <summary>
        /// Get/Set the folder's template name
        /// </summary>
        [XmlElement("Template")]
        public string Template
        {
            get { return (this.template); }
            set { this.template = value; }
        }

        /// <summary>
        /// Get/Set the stylesheet
        /// </summary>
        [XmlElement("Stylesheet")]
        public string Stylesheet
        {
            get { return (this.stylesheet); }
            set { this.stylesheet = value; }
        }

        /// <summary>
        /// Get/Set True if the pdf configuration is inheriting from its parents
        /// </summary>
        [XmlElement("XmlInherited")]
        public bool XmlInherited
        {
            get { return (this.xmlInherited); }
            set { this.xmlInherited = value; }
        }

        /// <summary>
        /// Get/Set True if the folder is live publishing pdf's
        /// </summary>
        [XmlElement("PublishPdfActive")]
        public bool PublishPdfActive
        {
            get { return (this.publishPdfActive); }
            set { this.publishPdfActive = value; }
        }
        /// <summary>
        /// Get/Set True if the folder is live publishing html
        /// </summary>
        [XmlElement("PublishHtmlActive")]
        public bool PublishHtmlActive
        {
            get { return (this.publishHtmlActive); }
            set { this.publishHtmlActive = value; }
        }

        /// <summary>
        /// Get/Set the path to the folder.
        /// </summary>
        [XmlElement("Path")]
        public string Path
        {
            get { return (this.path); }
            set { this.path = value; }
        }

        /// <summary>
        /// Get/Set the folder's pdf/xml access level
        /// </summary>
        [XmlElement("XmlConfiguration")]
        public string XmlConfiguration
        {
            get { return (this.xmlConfiguration); }
            set { this.xmlConfiguration = value; }
        }

        /// <summary>
        /// Get/Set the true = inherited, false = not inherited
        /// </summary>
        [XmlElement("InheritFlag")]
        public bool InheritFlag
        {
            get { return (this.inheritFlag); }
            set { this.inheritFlag = value; }
        }

        /// <summary>
        /// Get/Set the true = allow the child folders to inherit the alias, false = don't
        /// </summary>
        [XmlElement("InheritAlias")]
        public bool InheritAlias
        {
            get { return (this.inheritAlias); }
            set { this.inheritAlias = value; }
        }

        /// <summary>
        /// Get/Set the flag for turning on or off folder building
        /// </summary>
        [XmlElement("IscontentSearchable")]
        public bool IscontentSearchable
        {
            get { return (this.iscontentSearchable); }
            set { this.iscontentSearchable = value; }
        }

        /// <summary>
        /// Get/Set the flag for folder building inheritance
        /// </summary>
        [XmlElement("IsContentSearchableInherited")]
        public bool IsContentSearchableInherited
        {
            get { return (this.iscontentSearchableInherited); }
            set { this.iscontentSearchableInherited = value; }
        }

        /// <summary>
        /// Get/Set folder display settings.  Currently, this only contains
        /// a true/false indicator on whether the folder should be shown in the
        /// Add Content to Menu dialog.
        /// </summary>
        [XmlElement("DisplaySettings")]
        public int DisplaySettings
        {
            get { return displaySettings; }
            set { displaySettings = value; }
        }

        /// <summary>
        /// Get/Set the folder the display settings are inherited from.  
        /// </summary>
        [XmlElement("DisplaySettingsInheritedFrom")]
        public long DisplaySettingsInheritedFrom
        {
            get { return displaySettingsInheritedFrom; }
            set { displaySettingsInheritedFrom = value; }
        }

        /// <summary>
        /// Get/Set is display folder settings inherited.
        /// </summary>
        [XmlElement("IsDisplaySettingsInherited")]
        public bool IsDisplaySettingsInherited
        {
            get { return isDisplaySettingsInherited; }
            set { isDisplaySettingsInherited = value; }
        }

        /// <summary>
        /// The format of this string is not checked here. It defaults to empty.
        /// </summary>
        [XmlElement("FolderCfldAssignments")]
        public string FolderCfldAssignments
        {
            get { return folderCfldAssignments; }
            set { folderCfldAssignments = value; }
        }
    }

}
