/*
 * Describes one export run for translation: a title, the items to export, the source and target
 * languages, the XLIFF version, a size cap, and pseudo-localization and machine-translation
 * switches. Items are added through AddItem, which creates the list on first use.
 */
using System;
using System.Collections.Generic;
using Microsoft.Practices.EnterpriseLibrary.Validation.Validators;

namespace Jallavik.Cms.Localization
{
    [Serializable]
    public class LocalizationExportJob
    {
        #region Constructor

        /// <summary>
        /// Items and TargetLanguageIds start as null, not empty, so readers must check for null
        /// before the first AddItem call.
        /// </summary>
        public LocalizationExportJob(string jobTitle)
        {
            JobTitle = jobTitle;
            Items = null;
            SourceLanguageId = 0;
            TargetLanguageIds = null;
            XliffVersion = "1.2";
            // The default of long.MaxValue sits at the top of the allowed range, so there is no
            // practical limit unless a caller lowers it.
            MaxCompressedFileSize = long.MaxValue;
            PseudoLocalize = false;
            MachineTranslate = false;
        }

        #endregion

        #region Public Properties
        
        public string JobTitle { get; set; }
        public List<LocalizableItem> Items { get; set; }
        public int SourceLanguageId { get; set; }
        public List<int> TargetLanguageIds { get; set; }

        /// <summary>
        /// The pattern lists the accepted versions as alternatives; the default "1.2" set in the
        /// constructor is one of them.
        /// </summary>
        [RegexValidator("1\\.0|1\\.1|1\\.2|1\\.2\\.1")]
        public string XliffVersion { get; set; }

        /// <summary>
        /// Both bounds are inclusive, so 0 or any negative size fails validation.
        /// </summary>
        [RangeValidator(1L, RangeBoundaryType.Inclusive, long.MaxValue, RangeBoundaryType.Inclusive)]
        public long MaxCompressedFileSize { get; set; }

        public bool PseudoLocalize { get; set; }

        public bool MachineTranslate { get; set; }

        #endregion

        #region Public Methods

        /// <summary>
        /// Creates a recursive item with no language list, appends it without checking for
        /// duplicates, and returns it so the caller can fill in more fields.
        /// </summary>
        public LocalizableItem AddItem(LocalizableCmsObjectType localizableType, long id)
        {
            LocalizableItem item = new LocalizableItem(localizableType, id);

            if (Items == null)
                Items = new List<LocalizableItem>();

            Items.Add(item);

            return item;
        }

        /// <summary>
        /// Same as the other overload, but stores the given language list on the item by reference.
        /// </summary>
        public LocalizableItem AddItem(LocalizableCmsObjectType localizableType, long id, List<int> languageIds)
        {
            LocalizableItem item = new LocalizableItem(localizableType, id, languageIds);

            if (Items == null)
                Items = new List<LocalizableItem>();

            Items.Add(item);

            return item;
        }

        #endregion
    }
}
