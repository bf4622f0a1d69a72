/*
 * Describes a CMS folder as a localizable item. The constructor stores the request info, id and
 * language, and DataObject exposes the folder's Data. Reference files, notes and counts are all
 * reported as null.
 */
using System.Collections.Generic;
using System.Xml.XPath;
using Jallavik.Cms;
using Jallavik.Cms.Localization;
using Jallavik.Cms.Common;

namespace Jallavik.Cms.BusinessObjects.Localization
{
    internal partial class LocalizableFolder : ILocalizable
    {
        private FolderData data = null;
        private EkRequestInformation requestInfo;

        public LocalizableFolder(EkRequestInformation reqInfo, Jallavik.Cms.Localization.LocalizableCmsObjectType translatableType, long id, int languageId)
        {
            this.requestInfo = reqInfo;
            Id = id;
            LanguageId = languageId;
        }

        public long Id { get; private set; }

        public int LanguageId { get; private set; }

        public virtual object DataObject
        {
            get
            {
                return this.Data;
            }
        }

        public string TypeAbbrev
        {
            get { return "fold"; }
        }

        /// <summary>
        /// Returns null rather than an empty list, so callers must check for null before they
        /// enumerate; Notes and Counts below do the same.
        /// </summary>
        public List<ReferenceFile> ReferenceFiles
        {
            get { return null; }
        }

        public List<NoteData> Notes
        {
            get { return null; }
        }

        public List<CountUnit> Counts
        {
            get { return null; }
        }

        public Jallavik.Cms.Localization.LocalizableItem LocalizableExportItem { get; set; }
    }
}
