/*
 * Restores a catalog entry to an earlier version by copying that version's fields onto the
 * editable copy of the entry and publishing the result. Restore loads both the chosen version and
 * the current edit copy in the request's content language. It merges them through
 * RestoreEntryValues and hands the merged entry to UpdateAndPublish. No transaction or error
 * handling is applied here, so failures reach the caller directly.
 */
using System;
using System.Linq;

using Jallavik.Cms.Commerce.Data;
using Jallavik.Cms.Common;
using Jallavik.Cms.Common.Behaviors;
using Jallavik.Cms.Common.Behaviors.Content;
using sysData = System.Data;

namespace Jallavik.Cms.Commerce.Catalog.Behaviors
{
    public class RestoreEntryBehavior : IRestoreBehavior
    {
        #region Fields
        private EkRequestInformation _requestInformationInstance;
        #endregion

        #region Constructors
        /// <summary>
        /// Leaves the request information null; a subclass must set RequestInformation before
        /// Restore is called.
        /// </summary>
        public RestoreEntryBehavior() { }
        public RestoreEntryBehavior(EkRequestInformation requestInformation)
        {
            _requestInformationInstance = requestInformation;
            EkRequestInformation.ValidateRI(ref _requestInformationInstance);
        }
        #endregion

        #region Methods
        protected EkRequestInformation RequestInformation
        {
            get
            {
                return _requestInformationInstance;
            }
            set
            {
                _requestInformationInstance = value;
            }
        }

        /// <summary>
        /// Both lookups use RequestInformation.ContentLanguage, so a version is restored only
        /// within the current language.
        /// </summary>
        public void Restore(Int64 id, Int64 versionId)
        {
            EntryData entry = null;
            EntryData entry_version = null;

            CatalogEntry catalog = new CatalogEntry(RequestInformation);
            entry_version = catalog.GetItemVersion(id, RequestInformation.ContentLanguage, versionId);
            entry = catalog.GetItemEdit(id, RequestInformation.ContentLanguage, true);

            entry = RestoreEntryValues(entry, entry_version);

            catalog.UpdateAndPublish(entry);
        }

        /// <summary>
        /// This function is used to replace the current values with the entry_version data.
        /// </summary>
        /// <param name="entry"></param>
        /// <param name="entry_version"></param>
        /// <returns></returns>
        private EntryData RestoreEntryValues(EntryData entry, EntryData entry_version)
        {
            // Mutates and returns the same entry instance. Each listed field is taken from the
            // version, with two exceptions. Comment becomes, for example, "Restored from version
            // 7" for VersionId 7, and LastEditorId is set to the current user. Fields not listed
            // keep the entry's own values.
            entry.Attributes = entry_version.Attributes;
            entry.Comment = "Restored from version " + entry_version.VersionId.ToString();
            entry.Dimensions = entry_version.Dimensions;
            entry.FolderId = entry_version.FolderId;
            entry.Html = entry_version.Html;
            entry.Image = entry_version.Image;
            entry.IsArchived = entry_version.IsArchived;
            entry.IsBuyable = entry_version.IsBuyable;
            entry.IsMarkedForDeletion = entry_version.IsMarkedForDeletion;
            entry.IsPublished = entry_version.IsPublished;
            entry.LanguageId = entry_version.LanguageId;
            entry.LastEditorId = _requestInformationInstance.UserId;
            entry.Media = entry_version.Media;
            entry.Metadata = entry_version.Metadata;
            entry.Pricing = entry_version.Pricing;
            entry.QuantityMultiple = entry_version.QuantityMultiple;
            entry.Quicklink = entry_version.Quicklink;
            entry.Sku = entry_version.Sku;
            entry.Summary = entry_version.Summary;
            entry.TaxClassId = entry_version.TaxClassId;
            entry.Title = entry_version.Title;
            entry.Url = entry_version.Url;
            entry.Weight = entry_version.Weight;

            return entry;
        }
        #endregion
    }
}
