/*
 * Carries one row of a localization report: a content item's identity, status, translation state,
 * locale ids, dates, author, folder, smart form, template and metadata. It is a serializable
 * property bag with no logic beyond starting both of its lists empty.
 */
namespace Jallavik.Cms.BusinessObjects.Localization
{
    [System.Serializable]
    public class ReportingData : ICmsDataObject
    {
        #region contructors

        /// <summary>
        /// Initializes a new instance of the <see cref="T:ReportingData"/> class.
        /// </summary>
        public ReportingData()
        {
            // Both lists are created empty rather than left null, so a caller can add locales or
            // metadata directly after construction; a setter can still replace either list with
            // null.
            Locale = new System.Collections.Generic.List<int>();
            Metadata = new System.Collections.Generic.List<ContentMetaData>();
        }

        #endregion

        #region public properties

        /// <summary>
        /// Id and ContentId are separate properties; nothing in this class keeps them in step, so
        /// whoever fills the row decides what each holds.
        /// </summary>
        public long Id { get; set; }
        
        public string Title { get; set; }

        public string ContentStatus { get; set; }

        public byte TranslationStatus { get; set; }

        //translate status
        public Jallavik.Cms.Localization.LocalizationState ContentLocalizationState { get; set; }

        /// <summary>
        /// Locale holds plain integer ids; the class does not check them or remove duplicates.
        /// </summary>
        public System.Collections.Generic.List<int> Locale { get; set; }

        public System.DateTime LastModified { get; set; }

        public System.DateTime DateCreated { get; set; }

        /// <summary>
        /// Gets or sets the content id
        /// </summary>
        public long ContentId { get; set; }

        /// <summary>
        /// Gets or sets the language id
        /// </summary>
        public int LanguageId { get; set; }

        public Jallavik.Cms.Common.EkEnumeration.CMSContentType ContentType { get; set; }

        public Jallavik.Cms.Common.EkEnumeration.CMSContentSubtype ContentSubType { get; set; }

        public string AuthorFirstName { get; set; }

        public string AuthorLastName { get; set; }

        public string AuthorDisplayName { get; set; }

        public long AuthorId { get; set; }

        public long FolderId { get; set; }

        public System.Collections.Generic.List<ContentMetaData> Metadata { get; set; }

        /// <summary>
        /// Gets or sets the Folder Path
        /// </summary>
        public string FolderPath { get; set; }

        public long SmartformId { get; set; }

        public string SmartformTitle { get; set; }

        public long TemplateId { get; set; }

        public string TemplateFileName { get; set; }

        public Jallavik.Cms.Common.EkEnumeration.TemplateType TemplateType { get; set; }

        public Jallavik.Cms.Common.EkEnumeration.TemplateSubType TemplateSubType { get; set; }

        public bool TemplateIsPageBuilder { get; set; }

        public string AssetVersion { get; set; }

        #endregion
    }
}
