/*
 * Carries the initial search criteria and feature switches as public fields of a value type.
 * Copies are independent, and a default instance has null strings, false flags and zero counts. A
 * default instance also gets the zero-valued enum members, which are DateModifed order and
 * Descending direction.
 */
using System;
using Jallavik.Cms.Controls;

namespace Jallavik.Cms.Controls {
    #region [ekSearchConfig]
    /// <summary>
    /// Defines the initial user-provided search criteria, and features.
    /// </summary>
    public struct ekSearchConfig {
        #region Properties

        #region Search Types

        public string SearchText;
        public bool PreviewMode;
        public string FolderPath;
        public bool Recursive;
        /// <summary>
        /// Zero in a default instance; nothing in this struct sets a different default.
        /// </summary>
        public int MaxResults;
        public String SearchType;
        /// <summary>
        /// Defaults to DateModifed, the SearchOrder member with value zero.
        /// </summary>
        public SearchOrder OrderBy;
        /// <summary>
        /// Defaults to Descending, because Descending is the zero value and Ascending is one.
        /// </summary>
        public OrderByDirection OrderDirection;
        public bool AllowFragments;
        public bool searchContentDisable;
        public bool searchDocsDisable;
        #endregion

        #region Advanced Link Display
        /// <summary>
        /// The flags come in pairs, a Btn flag plus a plain flag for each kind of search target.
        /// </summary>
        public bool EnableAdvancedLink;
        public bool EnableContentBtn;
        public bool EnableContent;
        public bool EnableFormsBtn;
        public bool EnableForms;
        public bool EnableDMSAssetsBtn;
        public bool EnableDMSAssets;
        public bool EnableLibImagesBtn;
        public bool EnableLibImages;
        public bool EnableLibFilesBtn;
        public bool EnableLibFiles;
        public bool EnableLibHyperlinksBtn;
        public bool EnableLibHyperlinks;
        public bool EnableArchivedBtn;
        public bool EnableArchived;
        #endregion

        #region Target Folder
        public string TargetFolderDescriptionList;
        #endregion

        #region Teasers
        public bool RemoveTeaserHtml;
        /// <summary>
        /// Zero unless the caller sets it.
        /// </summary>
        public int MaxTeaserLength;
        #endregion

        #endregion
    }
    #endregion
}
