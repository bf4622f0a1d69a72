/*
 * Adapts a catalog product entry to the localization pipeline. It reports itself as a product to
 * the job and skeleton code, and adds a note when XLIFF-generated reference files exist. On
 * import, it reads asset details back from the skeleton and writes translated content into the
 * catalog as a new or updated entry. The catalog manager and the product data are created lazily
 * and cached per instance. ReferenceFiles and Notes share one cached reference list and note, so
 * whichever is read first runs ProcessReferencedAssets, and it runs only once.
 */
namespace Jallavik.Cms.BusinessObjects.Localization
{
    using Jallavik.Cms;
    using Jallavik.Cms.Commerce;
    using Jallavik.Cms.Common;
    using Jallavik.Cms.DataIO.LicenseManager;
    using Jallavik.Cms.Localization;
    using Jallavik.Cms.Site;
    using System;
    using System.Collections.Generic;
    using System.Linq;
    using System.Text;
    using System.Xml.XPath;

    internal class LocalizableProduct : LocalizableContent
    {
        // reference files
        List<ReferenceFile> referenceFiles = null;
        private NoteData referenceFilesNote;
        private List<NoteData> notes;

        /// <summary>
        /// Created on demand by CatalogEntryManager; AddProduct clears it before and after adding,
        /// so a new instance is built inside its language scope.
        /// </summary>
        private ICatalogEntry catalogEntryManager = null;
        /// <summary>
        /// Stays null when both lookups in ProductData fail, so the next read tries again.
        /// </summary>
        private EntryData entryData = null;

        public LocalizableProduct(EkRequestInformation reqInfo, LocalizableCmsObjectType translatableType, Int64 id, int languageId)
            : base(reqInfo, 0, id, languageId)
        {
        }

        protected ICatalogEntry CatalogEntryManager
        {
            get
            {
                if (catalogEntryManager == null)
                {
                    catalogEntryManager = ObjectFactory.GetCatalogEntry(requestInfo);
                }
                return catalogEntryManager;
            }
        }

        protected virtual EntryData ProductData
        {
            get
            {
                if (entryData == null)
                {
                    // Both lookups run under this item's language set as the preview language.
                    LocalizationCommon.UsingPreviewLanguage(requestInfo, this.LanguageId, () =>
                    {
                        try
                        {
                            // Tries the edit copy for this language first; exceptions are
                            // swallowed so the fallback below still runs.
                            entryData = CatalogEntryManager.GetItemEdit(this.Id, this.LanguageId, false);
                        }
                        catch
                        { }

                        if (entryData == null)
                        {
                            try
                            {
                                // The fallback lookup passes only the id, with no language
                                // argument.
                                entryData = CatalogEntryManager.GetItem(this.Id);
                            }
                            catch
                            { }
                        }
                    });
                }
                return entryData;
            }
        }

        public override LocalizableCmsObjectType LocalizableType
        {
            get { return LocalizableCmsObjectType.Product; }
        }

        public override LocalizationJobDataSet.LocalizationSkeletonRow.Types SkeletonType
        {
            get { return LocalizationJobDataSet.LocalizationSkeletonRow.Types.Product; }
        }

        public override string TypeAbbrev
        {
            get
            {
                return "prod";
            }
        }

        public override List<ReferenceFile> ReferenceFiles
        {
            get
            {
                if (referenceFiles == null)
                {
                    // The base list is processed here so that referenceFilesNote is ready for
                    // Notes.
                    referenceFiles = base.ReferenceFiles;
                    ProcessReferencedAssets(referenceFiles, out referenceFilesNote);
                }
                return referenceFiles;
            }
        }

        public override List<NoteData> Notes
        {
            get
            {
                if (notes == null)
                {
                    notes = base.Notes;

                    // When Notes is read before ReferenceFiles, the list is processed here
                    // instead; a later ReferenceFiles read returns the cached list without
                    // processing it again.
                    if (referenceFiles == null)
                    {
                        referenceFiles = base.ReferenceFiles;
                        ProcessReferencedAssets(referenceFiles, out referenceFilesNote);
                    }

                    // The note is added only when ProcessReferencedAssets found an XLIFF reference
                    // source and the content has asset data; otherwise its text stays empty.
                    if (!string.IsNullOrEmpty(referenceFilesNote.NoteText))
                    {
                        notes.Add(referenceFilesNote);
                    }
                }

                return notes;
            }
        }

        public override bool NeedsTranslationToLanguage(int targetLanguageId)
        {
            // Returns true when any referrer whose type name starts with XliffReferenceSource has
            // a true entry for the target language. A referrer whose map is null, lacks that key,
            // or maps it to false counts as false. If no referrer qualifies, the base class
            // decides.
            if (LocalizableExportItem != null && LocalizableExportItem.ReferencedBy != null
                && LocalizableExportItem.ReferencedBy.Exists(refBy => 
                    {
                        bool result = false;
                        if (refBy.TypeName.StartsWith("XliffReferenceSource", StringComparison.OrdinalIgnoreCase))
                        {
                            Dictionary<int, bool> needsTranslation = refBy.Item.NeedsTranslation;
                            bool value = false;
                            if (needsTranslation != null && needsTranslation.TryGetValue(targetLanguageId, out value))
                            {
                                result = value;
                            }
                        }
                        return result;
                    }))
            {
                return true;
            }
            return base.NeedsTranslationToLanguage(targetLanguageId);
        }

        public override string SerializeXliffSkeleton(XliffSkeleton skeleton)
        {
            // Adds nothing to the base skeleton; the string is returned as the base produced it.
            StringBuilder groupXml = new StringBuilder(base.SerializeXliffSkeleton(skeleton));

            ContentData contentData = Data;

            return groupXml.ToString();
        }

        public override void DeserializeXliffSkeleton(XliffSkeleton skeleton)
        {
            base.DeserializeXliffSkeleton(skeleton);

            if (Data != null)
            {
                // Looks for an AssetData element inside the body group whose resname is AssetData;
                // if none is found, Data is left unchanged.
                XPathNavigator assetDataNav = skeleton.SelectSingleNode(skeleton.XliffBody, "xlf:group[@resname=\"AssetData\"]/AssetData");

                if (assetDataNav != null)
                {
                    AssetData assetData = new AssetData();
                    // Gets a new GUID on every import, not an id read from the skeleton.
                    assetData.Id = System.Guid.NewGuid().ToString();
                    assetData.Version = skeleton.GetValueAsString(assetDataNav, "Version", string.Empty);
                    assetData.MimeType = skeleton.GetValueAsString(assetDataNav, "MimeType", string.Empty);
                    assetData.FileName = skeleton.GetValueAsString(assetDataNav, "FileName", string.Empty);
                    // Derived from the file name, so "guide.pdf" gives ".pdf" and an empty name
                    // gives an empty extension.
                    assetData.FileExtension = System.IO.Path.GetExtension(assetData.FileName);

                    // Read from the ContentStatus value in the tool section, with "A" as the
                    // default when it is absent.
                    assetData.Status = skeleton.GetValueAsString(skeleton.XliffTool, "tellara:value[@name='ContentStatus']", "A");

                    Data.AssetData = assetData;
                }
            }
        }

        public override void UpdateData(int sourceLanguageId)
        {
            // Nothing is written when Data is null.
            if (Data != null)
            {
                try
                {
                    AddTranslatedProduct(Data, sourceLanguageId);
                }
                catch (Exception exc)
                {
                    throw (exc);
                }
            }
        }

        private void AddTranslatedProduct(ContentData objTranslatedContentData, int sourceLanguageId)
        {
            var contentId = objTranslatedContentData.Id;
            var languageId = objTranslatedContentData.LanguageId;

            // GetEntryData returns null when the entry is missing in the target language or comes
            // back in another language; null selects the add path.
            var entry = GetEntryData(contentId, languageId);
            if (entry == null) // Add
            {
                // Get base data from the default language so we have all fields
                entry = GetEntryData(contentId, sourceLanguageId);

                // Copy values from content to entry data
                entry = CopyValuesFromContent(entry, objTranslatedContentData);

                // Seeding from the source language lets fields that ContentData does not carry
                // keep the source entry's values.
                AddProduct(entry);
            }
            else  // Update
            {
                var contentStatus = objTranslatedContentData.Status;
                // Copy values from content to entry data
                entry = CopyValuesFromContent(entry, objTranslatedContentData);

                LocalizationCommon.UsingLanguage(requestInfo, languageId, () =>
                {
                    // A failed check-out is ignored, and the save below is still attempted.
                    try // Might not be checked out; we will still continue on and save update if we can
                    {
                        CatalogEntryManager.CheckOut(entry.Id);
                    }
                    catch (Exception e) { }

                    // Status here is the value after copying from content: "I" checks the entry
                    // in, and any other value publishes it.
                    switch (entry.Status)
                    {
                        case "I":
                            CatalogEntryManager.UpdateAndCheckIn(entry);
                            break;

                        default:
                            CatalogEntryManager.UpdateAndPublish(entry);
                            break;
                    }
                });
            }
        }

        private void AddProduct(EntryData objTranslatedEntryData)
        {
            // Clearing the cached manager makes the CatalogEntryManager getter create a new one
            // inside the UsingLanguage scope below.
            this.catalogEntryManager = null;

            LocalizationCommon.UsingLanguage(requestInfo, objTranslatedEntryData.LanguageId, () =>
            {
                // "O" saves the new entry, "I" checks it in, and any other status publishes it.
                switch (objTranslatedEntryData.Status)
                {
                    case "O":
                        CatalogEntryManager.AddAndSave(objTranslatedEntryData);
                        break;

                    case "I":
                        CatalogEntryManager.AddAndCheckIn(objTranslatedEntryData);
                        break;

                    default:
                        CatalogEntryManager.AddAndPublish(objTranslatedEntryData);
                        break;
                }
            });

            // Cleared again so later calls do not reuse the manager created under this language
            // scope.
            this.catalogEntryManager = null;
        }

        private void ProcessReferencedAssets(List<ReferenceFile> files, out NoteData note)
        {
            // The out struct is assigned before any early return; an empty NoteText means that no
            // note applies.
            note.Author = string.Empty;
            note.LanguageId = 1033;
            note.NoteText = string.Empty;

            if (files == null || files.Count == 0)
            {
                return;
            }

            List<ReferenceFile> references = new List<ReferenceFile>(4);
            foreach (ReferenceFile file in files)
            {
                // Only files whose type name starts with XliffReferenceSource, compared without
                // regard to case, count as references.
                if (file.TypeName.StartsWith("XliffReferenceSource", StringComparison.OrdinalIgnoreCase))
                {
                    references.Add(file);
                }
            }

            if (references.Count > 0)
            {
                AssetData objAssetData = this.Data.AssetData;
                if (objAssetData != null)
                {
                    if (String.IsNullOrEmpty(objAssetData.FileName))
                    {
                        // When the asset has no file name, the value returned by
                        // CopyAssetForExport becomes its file name.
                        objAssetData.FileName = CopyAssetForExport(objAssetData.Id, LocalizableExportItem, assetFilesPath);
                    }
                    note.Author = "Jallavik extraction tool";
                    note.LanguageId = 1033;
                    // For example, FileName "a.docx" with references "x.xml" and "y.xml" gives
                    // "The file 'a.docx' is generated from 'x.xml, y.xml'".
                    note.NoteText = string.Format("The file '{0}' is generated from '{1}'", objAssetData.FileName, string.Join(", ", references.Select(n => n.Filename).ToArray()));
                }
            }
        }

        protected EntryData GetEntryData(Int64 entryId, int languageId)
        {
            EntryData objEntryData = null;
            try
            {
                // The lookup runs under the requested language; any exception is swallowed and
                // yields null.
                LocalizationCommon.UsingLanguage(requestInfo, languageId, () =>
                {
                    objEntryData = CatalogEntryManager.GetItem(entryId);
                    // An entry returned in a different language is discarded, so requesting
                    // language 3 and receiving language 2 gives null, and the caller adds a
                    // translation.
                    if (objEntryData != null && languageId != objEntryData.LanguageId)
                    {
                        objEntryData = null;
                    }
                });
            }
            catch (Exception e) { }

            return objEntryData;
        }

        /// <summary>
        /// Overwrites the mapped fields on the given entry in place and returns that same object.
        /// </summary>
        protected EntryData CopyValuesFromContent(EntryData entry, ContentData content)
        {
            entry.Comment = content.Comment;
            entry.FolderId = content.FolderId;
            entry.Html = content.Html;
            entry.Id = content.Id;
            entry.Image = content.Image;
            entry.ImageThumbnail = content.ImageThumbnail;
            entry.LanguageId = content.LanguageId;

            // GoLive
            DateTime goLive = DateTime.MinValue;
            // GoLive is set only when DisplayGoLive parses; otherwise the entry keeps its previous
            // value.
            if (DateTime.TryParse(content.DisplayGoLive, out goLive))
            {
                entry.GoLive = goLive;
            }

            // End Date
            DateTime endDate = DateTime.MaxValue;
            // EndDate is likewise set only on a successful parse of DisplayEndDate.
            if (DateTime.TryParse(content.DisplayEndDate, out endDate))
            {
                entry.EndDate = endDate;
            }

            // Metadata
            if (content.MetaData != null)
            {
                // The metadata is copied into a new list, and null content metadata yields an
                // empty list, so Metadata is never left null here.
                entry.Metadata = new List<ContentMetaData>(content.MetaData);
            }
            else
            {
                entry.Metadata = new List<ContentMetaData>(0);
            }

            entry.Quicklink = content.Quicklink;
            // An empty content status keeps the entry's existing status, for example the one
            // seeded from the source language.
            if (!String.IsNullOrEmpty(content.Status))
            {
                entry.Status = content.Status;
            }
            // The content's Teaser is stored as the entry's Summary.
            entry.Summary = content.Teaser;
            entry.Title = content.Title;

            return entry;
        }
    }
}
