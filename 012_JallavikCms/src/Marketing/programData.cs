namespace Jallavik.Cms.Marketing
{
	using System;
	using Jallavik.Cms.Common;
	using Jallavik.Cms.Contracts;
    using Microsoft.Practices.EnterpriseLibrary.Validation;

    /// <summary>
    /// Program data, extend FolderData
    /// </summary>
    [Serializable]    
    public class ProgramData : FolderData
    {
        /// <summary>
        /// data field for the Program startdate
        /// </summary>
        private DateTime startdate = DateTime.MinValue;

        /// <summary>
        /// data field for the Program enddate
        /// </summary>
        private DateTime enddate;

        /// <summary>
        /// data field for the code of this Program
        /// </summary>
        private string code;

        /// <summary>
        /// Constructor
        /// </summary>
        public ProgramData() : base()
        {
            // Initialize runs after the base constructor, so its defaults override whatever the
            // base set. These include Id 0 and the Program folder type.
            this.Initialize();
        }

        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="folderData">The parent folder of this program.</param>
        internal ProgramData(FolderData folderData)
            : base()
        {
            // The order matters: the defaults are applied first and the folder's values then
            // overwrite them. FolderType therefore ends up as the folder's own type, and if that
            // is not Program, IsValid reports it.
            this.Initialize();
            this.LoadFolderData(folderData);
        }

        /// <summary>
        /// Gets or sets the start date property of the Program.
        /// </summary>
        public DateTime StartDate
        {
            get
            {
                return this.startdate;
            }

            set
            {
                this.startdate = value;
            }
        }

        /// <summary>
        /// Gets or sets the end date property of the Program.
        /// </summary>
        public DateTime EndDate
        {
            get
            {
                // EndDate defaults to default(DateTime), which equals DateTime.MinValue, the same
                // value as StartDate's explicit default.
                return this.enddate;
            }

            set
            {
                this.enddate = value;
            }
        }

        /// <summary>
        /// Gets or sets the code property of the Program.
        /// </summary>
        public string Code
        {
            get
            {
                return this.code;
            }

            set
            {
                this.code = value;
            }
        }
        
        /// <summary>
        /// Loads a folder.
        /// </summary>
        /// <param name="folderData">The folderData to use when loading this program.</param>
        public void LoadFolderData(FolderData folderData)
        {
            if (folderData == null)
            {
                throw new ArgumentNullException("folderData");
            }

            // Only these five fields are copied. All other fields keep the defaults from
            // Initialize or the base class.
            this.Id = folderData.Id;
            this.Name = folderData.Name;
            this.ParentId = folderData.ParentId;
            this.FolderType = folderData.FolderType;
            this.FolderTaxonomy = folderData.FolderTaxonomy;
        }

        /// <summary>
        /// Validates the data object.
        /// </summary>
        /// <param name="validationResult">The validation result collection.</param>
        /// <returns>True if the data is valid.</returns>
        public bool IsValid(ValidationResults validationResult)
        {
            // Results are added to the caller's collection, and that collection's overall IsValid
            // is returned. Failures already in the collection therefore also make this return
            // false. A null collection throws.
            if (string.IsNullOrEmpty(this.Name))
            {
                validationResult.AddResult(new Microsoft.Practices.EnterpriseLibrary.Validation.ValidationResult(Errors.WebCalendar_NameRequired, this, "Name", string.Empty, null));
            }
            if (this.FolderType != (int)EkEnumeration.FolderType.Program)
            {
                validationResult.AddResult(new Microsoft.Practices.EnterpriseLibrary.Validation.ValidationResult(Errors.WebCalendar_InvalidFolderType, this, "FolderType", string.Empty, null));
            }
            return validationResult.IsValid;
        }

        /// <summary>
        /// Initializes default values.
        /// </summary>
        private void Initialize()
        {
            this.Id = 0;
            this.SitemapInherited = 0;
            this.MetaInherited = 0;
            this.XmlInherited = false;
            this.FolderType = (int)EkEnumeration.FolderType.Program;
        }
    }
}
