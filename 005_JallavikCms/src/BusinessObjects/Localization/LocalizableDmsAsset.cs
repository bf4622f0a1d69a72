/*
 * Carries a document-management asset through the localization export and import cycle. On export,
 * SerializeXliffSkeleton adds an AssetData group to the base skeleton, copying the asset file out
 * first when no file name is known. The ReferenceFiles and Notes getters attach a note naming the
 * XLIFF sources the file is generated from. On import, DeserializeXliffSkeleton rebuilds AssetData
 * from that group with a fresh id. UpdateData then moves or copies the translated file from the
 * asset folder into the web share and checks it in, either adding new content through AddAsset or
 * editing the existing target-language content.
 */
#region Using Statements

using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text;
using Microsoft.VisualBasic;

using EkConfig = Jallavik.ASM.AssetConfig.DocumentManagerData;
using EkUrlHelper = Jallavik.ASM.AssetConfig.Utilities.UrlHelper;

using Jallavik.Cms;
using Jallavik.Cms.BusinessObjects;
using Jallavik.Cms.Common;
using Jallavik.Cms.Localization;
using Jallavik.Cms.LocalizationJobDataSetTableAdapters;


#endregion

namespace Jallavik.Cms.BusinessObjects.Localization
{
    internal class LocalizableDmsAsset : LocalizableContent, ILocalizableDmsAsset, ILocalizable
    {
        /// <summary>
        /// False by default, so UpdateData moves the translated file into the web share unless a
        /// caller sets CopyFileInsteadOfMove.
        /// </summary>
        private bool copyFileInsteadOfMove = false;
        /// <summary>
        /// Filled lazily by ReferenceFiles or Notes; null means the reference note has not been
        /// built yet.
        /// </summary>
        private List<ReferenceFile> referenceFiles;
        /// <summary>
        /// Built together with referenceFiles by ProcessReferencedAssets. An empty NoteText means
        /// there is no note to add.
        /// </summary>
        private NoteData referenceFilesNote;
        /// <summary>
        /// The base notes plus the optional reference note, built once on the first read of Notes.
        /// </summary>
        private List<NoteData> notes;

        #region Ctors

        /// <summary>
        /// translatableType is not forwarded; the base gets None, and the LocalizableType override
        /// reports the asset type instead.
        /// </summary>
        public LocalizableDmsAsset(Jallavik.Cms.Common.EkRequestInformation reqInfo, Jallavik.Cms.Localization.LocalizableCmsObjectType translatableType, long id, int languageId)
            : base(reqInfo, Jallavik.Cms.Localization.LocalizableCmsObjectType.None, id, languageId)
        {
        }

        #endregion

        #region ILocalizableDmsAsset Members

        /// <summary>
        /// UpdateData reads this both to choose copy or move and, if the check-in fails, to choose
        /// between deleting the copy and moving the file back.
        /// </summary>
        public virtual bool CopyFileInsteadOfMove
        {
            get
            {
                return copyFileInsteadOfMove;
            }
            set
            {
                copyFileInsteadOfMove = value;
            }
        }

        #endregion

        #region Properties

        public override LocalizableCmsObjectType LocalizableType
        {
            get
            {
                return LocalizableCmsObjectType.DmsAsset;
            }
        }

        /// <summary>
        /// Tests run in order and the first match wins, so specific tests must stay ahead of
        /// general ones. Examples: image/svg+xml gives Image before the +xml test is reached, and
        /// application/xhtml+xml gives HTML because xhtml is tested before xml.
        /// application/vnd.ms-excel gives Excel before the application/vnd. fallback to Office. A
        /// wordprocessingml .document type matches none of the Office names and falls to
        /// OOXMLDocument.
        /// </summary>
        public override Jallavik.Cms.LocalizationJobDataSet.LocalizationSkeletonRow.Types SkeletonType
        {
            get
            {
                if (null == Data)
                {
                    return LocalizationJobDataSet.LocalizationSkeletonRow.Types.Unknown;
                }

                // The mime type is lower-cased once, so every test below ignores case.
                string strMimeType = Data.AssetData.MimeType.ToLower();

                if (strMimeType.StartsWith("image/"))
                    return LocalizationJobDataSet.LocalizationSkeletonRow.Types.Image;
                if (strMimeType.StartsWith("audio/"))
                    return LocalizationJobDataSet.LocalizationSkeletonRow.Types.Audio;
                if (strMimeType.StartsWith("video/"))
                    return LocalizationJobDataSet.LocalizationSkeletonRow.Types.Video;
                if (strMimeType.StartsWith("application/pdf"))
                    return LocalizationJobDataSet.LocalizationSkeletonRow.Types.PDF;
                if (strMimeType.Contains("msword"))
                    return LocalizationJobDataSet.LocalizationSkeletonRow.Types.Word;
                if (strMimeType.Contains("ms-excel"))
                    return LocalizationJobDataSet.LocalizationSkeletonRow.Types.Excel;
                if (strMimeType.Contains("ms-powerpoint"))
                    return LocalizationJobDataSet.LocalizationSkeletonRow.Types.Powerpoint;
                if (strMimeType.Contains("mspublisher"))
                    return LocalizationJobDataSet.LocalizationSkeletonRow.Types.Publisher;
                if (strMimeType.Contains("visio"))
                    return LocalizationJobDataSet.LocalizationSkeletonRow.Types.Visio;
                if (strMimeType.Contains("flash"))
                    return LocalizationJobDataSet.LocalizationSkeletonRow.Types.Flash;
                // Archive needs both the application/ prefix and a compress or zip marker;
                // application/zip and application/x-compressed both qualify.
                if (strMimeType.StartsWith("application/"))
                {
                    if (strMimeType.Contains("compress") || strMimeType.Contains("zip"))
                    {
                        return LocalizationJobDataSet.LocalizationSkeletonRow.Types.Archive;
                    }
                }
                if (strMimeType.Contains("document"))
                    return LocalizationJobDataSet.LocalizationSkeletonRow.Types.OOXMLDocument;
                if ("text/html" == strMimeType || strMimeType.Contains("xhtml"))
                    return LocalizationJobDataSet.LocalizationSkeletonRow.Types.HTML;

                if (strMimeType.Contains("/xml") || strMimeType.Contains("+xml"))
                    return LocalizationJobDataSet.LocalizationSkeletonRow.Types.XML;

                if (strMimeType.StartsWith("text/"))
                    return LocalizationJobDataSet.LocalizationSkeletonRow.Types.Text;
                if (strMimeType.StartsWith("application/vnd."))
                    return LocalizationJobDataSet.LocalizationSkeletonRow.Types.Office;

                return LocalizationJobDataSet.LocalizationSkeletonRow.Types.Unknown;  // all other
            }
        }

        public override string TypeAbbrev
        {
            get
            {
                return "file";
            }
        }

        /// <summary>
        /// Recomputed on every read, with no caching. No Data gives NotLocalizable, and a .zip
        /// extension in any case gives NotTranslated without consulting the base. Anything else,
        /// including an asset with no AssetData, defers to the base state.
        /// </summary>
        public override LocalizationState LocalizationState
        {
            get
            {
                LocalizationState locState = LocalizationState.NotLocalizable;

                if (Data != null)
                {
                    AssetData data = Data.AssetData;

                    if (data != null && String.Equals(data.FileExtension, ".zip", StringComparison.InvariantCultureIgnoreCase))
                    {
                        locState = LocalizationState.NotTranslated;
                    }
                    else
                    {
                        locState = base.LocalizationState;
                    }
                }

                return locState;
            }
        }

        public override List<ReferenceFile> ReferenceFiles
        {
            get
            {
                if (null == referenceFiles)
                {
                    // The base list is loaded once, and processing it also fills
                    // referenceFilesNote for the Notes getter.
                    referenceFiles = base.ReferenceFiles;
                    ProcessReferencedAssets(referenceFiles, out referenceFilesNote);
                }
                return referenceFiles;
            }
        }

        /// <summary>
        /// The reference note exists only after referenceFiles has been processed, so Notes runs
        /// that processing itself when ReferenceFiles has not been read yet. The note is appended
        /// only when its text is not empty, and the list is built once.
        /// </summary>
        public override List<NoteData> Notes
        {
            get
            {
                if (null == notes)
                {
                    notes = base.Notes;

                    if (null == referenceFiles)
                    {
                        referenceFiles = base.ReferenceFiles;
                        ProcessReferencedAssets(referenceFiles, out referenceFilesNote);
                    }

                    if (!String.IsNullOrEmpty(referenceFilesNote.NoteText))
                    {
                        notes.Add(referenceFilesNote);
                    }
                }

                return notes;
            }
        }

        #endregion
        #region Methods

        /// <summary>
        /// The asset needs translation into the target language when any item referencing it
        /// through an XliffReferenceSource type (prefix match, any case) needs translation into
        /// that language. A referencing item with no entry for the language counts as not needing
        /// it. The base rule decides only when no such reference answers yes.
        /// </summary>
        public override bool NeedsTranslationToLanguage(int targetLanguageId)
        {
            bool isReferencedByXliffFile = false;
            if ((null != LocalizableExportItem) && (null != LocalizableExportItem.ReferencedBy))
            {
                isReferencedByXliffFile = LocalizableExportItem.ReferencedBy.Exists(
                    delegate(Jallavik.Cms.Localization.LocalizableItem.ReferenceType refBy)
                    {
                        bool needs = false;
                        if (refBy.TypeName.StartsWith("XliffReferenceSource", StringComparison.OrdinalIgnoreCase))
                        {
                            Dictionary<int, bool> refByNeeds = refBy.Item.NeedsTranslation;
                            bool targetNeedsTranslation = false;
                            if (null != refByNeeds && refByNeeds.TryGetValue(targetLanguageId, out targetNeedsTranslation))
                            {
                                needs = targetNeedsTranslation;
                            }
                        }
                        return needs;
                    });
            }

            return isReferencedByXliffFile ? true : base.NeedsTranslationToLanguage(targetLanguageId);
        }

        /// <summary>
        /// Appends an AssetData group after the base skeleton text. DeserializeXliffSkeleton reads
        /// Version, MimeType and FileName back from this group, but not Id.
        /// </summary>
        public override string SerializeXliffSkeleton(XliffSkeleton skeleton)
        {
            StringBuilder result = new StringBuilder(base.SerializeXliffSkeleton(skeleton));

            if (null != Data)
            {
                AssetData data = Data.AssetData;
                if (null != data)
                {
                    // Without a file name, the asset is first copied into the export folder and
                    // the returned name is stored on the asset, so later reads find it set and do
                    // not copy again.
                    if (String.IsNullOrEmpty(data.FileName))
                    {
                        data.FileName = CopyAssetForExport(data.Id, LocalizableExportItem, assetFilesPath);
                    }

                    result.AppendLine(@"<xlf:group resname=""AssetData"">");
                    result.AppendLine("<AssetData>");
                    // Each value goes through MakeTextSafe before it is placed between tags.
                    result.Append("<Id>").Append(XliffSkeleton.MakeTextSafe(data.Id)).AppendLine("</Id>");
                    result.Append("<Version>").Append(XliffSkeleton.MakeTextSafe(data.Version)).AppendLine("</Version>");
                    result.Append("<MimeType>").Append(XliffSkeleton.MakeTextSafe(data.MimeType)).AppendLine("</MimeType>");
                    result.Append("<FileName>").Append(XliffSkeleton.MakeTextSafe(data.FileName)).AppendLine("</FileName>");

                    result.AppendLine("</AssetData>");
                    result.AppendLine("</xlf:group>");
                }
            }

            return result.ToString();
        }

        /// <summary>
        /// Replaces the loaded AssetData with one built from the skeleton. If the group is missing,
        /// the loaded AssetData stays as it was.
        /// </summary>
        public override void DeserializeXliffSkeleton(XliffSkeleton skeleton)
        {
            base.DeserializeXliffSkeleton(skeleton);

            if (Data != null)
            {
                var nav = skeleton.SelectSingleNode(skeleton.XliffBody, @"xlf:group[@resname=""AssetData""]/AssetData");
                if (nav != null)
                {
                    AssetData data = new AssetData();
                    // A new GUID becomes the asset id, so the serialized Id is not reused.
                    // UpdateData later appends this id to the checked-in file name.
                    data.Id = Guid.NewGuid().ToString();
                    data.Version = skeleton.GetValueAsString(nav, "Version", string.Empty);
                    data.MimeType = skeleton.GetValueAsString(nav, "MimeType", string.Empty);
                    data.FileName = skeleton.GetValueAsString(nav, "FileName", string.Empty);
                    // The extension comes from the file name (brochure.pdf gives .pdf), and the
                    // .zip test in LocalizationState reads it.
                    data.FileExtension = System.IO.Path.GetExtension(data.FileName);
                    data.Status = skeleton.GetValueAsString(skeleton.XliffTool, @"tellara:value[@name='ContentStatus']", "A");
                    Data.AssetData = data;
                }
            }

            return;
        }

        public override void UpdateData(int sourceLanguageId)
        {
            if (null != Data)
            {
                // Runs only when a translated file name is present, which DeserializeXliffSkeleton
                // sets from the skeleton.
                if (null != Data.AssetData && !String.IsNullOrEmpty(Data.AssetData.FileName))
                {
                    // A relative web share path is resolved against the application's physical
                    // path.
                    string uploadPath = EkConfig.Instance.WebSharePath;
                    if (!Path.IsPathRooted(uploadPath))
                    {
                        uploadPath = Path.Combine(EkUrlHelper.GetAppPhysicalPath(), uploadPath);
                    }

                    // The skeleton file name is combined with the asset folder and must still
                    // resolve inside it. A name such as ..\other.pdf would leave the folder and is
                    // refused before any file is touched.
                    string translatedAssetPath = Path.Combine(assetFilesPath, Data.AssetData.FileName);
                    if (!IsInFolder(translatedAssetPath, assetFilesPath))
                    {
                        throw new InvalidOperationException("The asset file name does not refer to a file in the asset folder.");
                    }
                    FileInfo translatedAssetFileInfo = new FileInfo(translatedAssetPath);
                    string assetId = Data.AssetData.Id;
                    // The share file name is the translated file's name with the asset id
                    // appended; for example, brochure.pdf with id abc gives brochure.pdfabc.
                    string translatedAssetFileName = translatedAssetFileInfo.Name + assetId;
                    string checkinAssetFile = Path.Combine(uploadPath, translatedAssetFileName);

                    // A copy overwrites any file of the same name in the share. A move removes the
                    // file from the asset folder, which is why the rollback below moves it back
                    // instead of deleting it.
                    if (CopyFileInsteadOfMove)
                    {
                        LocalizationCommon.CopyFile(
                                translatedAssetPath, // string srcPath, 
                                uploadPath, // string destFolder, 
                                translatedAssetFileName, // string destFileName, 
                                LocalizationCommon.CopyExistingFileBehavior.Overwrite); // CopyExistingFileBehavior copyBehavior
                    }
                    else
                    {
                        LocalizationCommon.MoveFile(
                                translatedAssetPath, // string srcPath, 
                                uploadPath, // string destFolder, 
                                translatedAssetFileName); // string destFileName, 
                    }
                    try
                    {
                        AddTranslatedAsset(checkinAssetFile, Data);
                    }
                    catch (System.Exception ex)
                    {
                        // If the check-in fails, the file copied into the share is deleted, or a
                        // moved file is moved back, on a best-effort basis, and the original error
                        // is thrown again.
                        try
                        {
                            if (CopyFileInsteadOfMove)
                            {
                                System.IO.File.Delete(checkinAssetFile);
                            }
                            else
                            {
                                System.IO.File.Move(checkinAssetFile, translatedAssetPath);
                            }
                        }
                        catch { }

                        throw ex;
                    }

                    // The URL alias is saved only after a successful check-in, because a failure
                    // above leaves through the rethrow.
                    SaveUrlAlias(LanguageId);

                    if ((Data.MetaData != null) && (Data.MetaData.Count() > 0))
                    {
                        //Invoking submitcontenttask after data is updated.
                        SubmitContent(sourceLanguageId, Data);
                    }
                }
            }
        }

        /// <summary>
        /// Checks that path, once made absolute, starts with the folder plus a trailing separator,
        /// ignoring case. The added separator keeps C:\assets2\f from matching C:\assets. An empty
        /// or null folder means the current directory.
        /// </summary>
        private static bool IsInFolder(string path, string folder)
        {
            string root = Path.GetFullPath(String.IsNullOrEmpty(folder) ? Directory.GetCurrentDirectory() : folder);
            if (!root.EndsWith(Path.DirectorySeparatorChar.ToString()) && !root.EndsWith(Path.AltDirectorySeparatorChar.ToString()))
            {
                root += Path.DirectorySeparatorChar;
            }
            return Path.GetFullPath(path).StartsWith(root, StringComparison.OrdinalIgnoreCase);
        }

        /// <summary>
        /// Looks up content with the same id in the target language. If none exists, the
        /// translation is added as new content; otherwise the existing content's asset is edited
        /// with the file from the share.
        /// </summary>
        private void AddTranslatedAsset(string assetFilePath, Jallavik.Cms.ContentData objTranslatedContentData)
        {
            long targetContentId = objTranslatedContentData.Id;
            int targetLanguageId = objTranslatedContentData.LanguageId;

            ContentData targetContentData = GetContentData(targetContentId, targetLanguageId);

            if (null == targetContentData)
            {
                AddAsset(objTranslatedContentData);
            }
            else
            {
                // The file stays open only for the EditAsset call and is closed when the using
                // block ends.
                using (FileStream assetFile = File.Open(assetFilePath, FileMode.Open))
                {
                    LocalizableAssetUpdateData updateData = new LocalizableAssetUpdateData();
                    updateData.ContentId = targetContentId;
                    updateData.LanguageId = targetLanguageId;
                    updateData.AssetId = objTranslatedContentData.AssetData.Id;
                    updateData.FileName = objTranslatedContentData.AssetData.FileName;
                    updateData.FolderId = objTranslatedContentData.FolderId;
                    updateData.GoLive = objTranslatedContentData.GoLive;
                    updateData.EndDate = objTranslatedContentData.EndDate;
                    updateData.EndDateAction = (EkEnumeration.CMSEndDateAction)objTranslatedContentData.EndDateAction;
                    updateData.Title = objTranslatedContentData.Title;
                    updateData.Comment = objTranslatedContentData.Comment;
                    updateData.Teaser = objTranslatedContentData.Teaser;
                    updateData.MetaData = GetUpdateMetaData(objTranslatedContentData);
                    updateData.TaxonomyTreeIds = string.Empty;

                    if (objTranslatedContentData.AssetData.Status == "O")
                    {
                        updateData.Status = "O";
                    }
                    else if (objTranslatedContentData.AssetData.Status == "I")
                    {
                        updateData.Status = "I";
                    }
                    else
                    {
                        updateData.Status = "A";
                    }
                    // EditAsset runs under the target language, so the API acts on that language's
                    // version.
                    LocalizationCommon.UsingLanguage(requestInfo, targetLanguageId, delegate {
                        contentApi.EditAsset(assetFile, updateData);
                    });
                }
            }
        }

        /// <summary>
        /// Packs the new content into a keyed Collection for AddMultiContent. The key names are the
        /// ones that call reads, and each key may appear only once.
        /// </summary>
        private void AddAsset(Jallavik.Cms.ContentData objTranslatedContentData)
        {
            AssetData[] assets = new AssetData[1];
            // One only - The UI only displays only one asset (oPageData.ContentData.AssetData)                    
            assets[0] = new AssetData();
            assets[0].Id = objTranslatedContentData.AssetData.Id;
            assets[0].FileName = objTranslatedContentData.AssetData.FileName;
            assets[0].MimeType = objTranslatedContentData.AssetData.MimeType;
            assets[0].FileExtension = objTranslatedContentData.AssetData.FileExtension;
            assets[0].Type = objTranslatedContentData.Type;
            assets[0].Language = objTranslatedContentData.LanguageId;

            Collection coll = new Collection();
            if (objTranslatedContentData.AssetData.Status == "O")
            {
                coll.Add("save", "Mode", null, null);
            }
            else if (objTranslatedContentData.AssetData.Status == "I")
            {
                coll.Add("checkin", "Mode", null, null);
            }
            else
            {
                coll.Add("publish", "Mode", null, null);
            }
            coll.Add(assets, "AssetInfo", null, null);
            coll.Add(string.Empty, "Taxonomy", null, null);
            coll.Add(objTranslatedContentData.LanguageId, "ContentLanguage", null, null);
            coll.Add(objTranslatedContentData.LanguageId, "LanguageID", null, null);
            coll.Add(objTranslatedContentData.FolderId, "FolderID", null, null);
            coll.Add(string.Empty, "MyCollection", null, null);

            coll.Add(objTranslatedContentData.Html, "ContentHtml", null, null);
            string[] assetIds = { objTranslatedContentData.AssetData.Id };
            coll.Add(assetIds, "AssetIds", null, null);

            coll.Add((EkEnumeration.CMSContentType)objTranslatedContentData.Type, "ContentType", null, null);
            coll.Add(objTranslatedContentData.Type, "Type", null, null);

            // For type 104, the HTML is also sent as MediaText with & escaped. ContentHtml is
            // removed before it is added again, because adding an existing key to a Collection
            // throws.
            if (104 == objTranslatedContentData.Type)
            {
                if (objTranslatedContentData.Html != string.Empty)
                {
                    coll.Add(objTranslatedContentData.Html.Replace("&", "&amp;"), "MediaText", null, null);
                    coll.Remove("ContentHtml");
                    coll.Add(objTranslatedContentData.Html, "ContentHtml", null, null); // should not be "", so putting what the MediaText would have put in the ue field anyway...
                }
                else
                {
                    coll.Add(string.Empty, "MediaText", null, null);
                }
            }
            coll.Add(objTranslatedContentData.Image, "Image", null, null);
            coll.Add(false, "LockedContentLink", null, null);
            coll.Add(objTranslatedContentData.Title, "ContentTitle", null, null);
            coll.Add(objTranslatedContentData.Comment, "Comment", null, null);
            coll.Add(objTranslatedContentData.Id, "ContentID", null, null);

            AssetUpdateMetaData[] updateMetaData = GetUpdateMetaData(objTranslatedContentData);
            coll.Add(updateMetaData, "MetaData", null, null);
            coll.Add(true, "AddToQlink", null, null);
            coll.Add(objTranslatedContentData.Teaser, "ContentTeaser", null, null);
            coll.Add(string.Empty, "SearchText", null, null);
            coll.Add(objTranslatedContentData.GoLive, "GoLive", null, null);
            coll.Add(objTranslatedContentData.EndDate, "EndDate", null, null);
            coll.Add(objTranslatedContentData.EndDateAction, "EndDateAction", null, null);
            coll.Add(false, "IsSearchable", null, null);
            coll.Add(objTranslatedContentData.TemplateConfiguration, "MultiTemplateID", null, null);
            coll.Add(objTranslatedContentData.ManualAliasId, "UrlAliasId", null, null);
            coll.Add(true, "FileChanged", null, null);
            coll.Add(true, "BatchProcess", null, null);
            contentApi.AddMultiContent(coll);
        }

        /// <summary>
        /// Builds one entry per metadata item, mapping each metadata type to its id in the
        /// content's language. A slot whose mapped id is not positive stays null, and the method
        /// returns null when there is no metadata.
        /// </summary>
        private AssetUpdateMetaData[] GetUpdateMetaData(Jallavik.Cms.ContentData contentData)
        {
            AssetUpdateMetaData[] updateMetaData = null;
            long targetMetaTypId = 0;

            if (contentData.MetaData != null)
            {
                int metaDataCount = contentData.MetaData.Count();
                if (metaDataCount > 0)
                {
                    updateMetaData = new AssetUpdateMetaData[metaDataCount];

                    for (int i = 0; i < metaDataCount; i++)
                    {
                        ContentMetaData metaData = contentData.MetaData[i];
                        targetMetaTypId = GetMetaTypeIdForLanguage(metaData.Id, contentData.LanguageId);
                        if (targetMetaTypId > 0)
                        {
                            AssetUpdateMetaData meta = new AssetUpdateMetaData();
                            meta.ContentId = contentData.Id;
                            meta.Text = metaData.Text;
                            meta.TypeId = targetMetaTypId;
                            updateMetaData[i] = meta;
                        }
                    }
                }
            }

            return updateMetaData;
        }


        private void ProcessReferencedAssets(List<ReferenceFile> files, out NoteData note)
        {
            // The note starts with empty text, so callers can test NoteText even when no XLIFF
            // references exist.
            note.Author = String.Empty;
            note.LanguageId = 1033;
            note.NoteText = string.Empty;

            if (null == files || files.Count == 0)
            {
                return;
            }

            List<ReferenceFile> xliffReferencedFiles = new List<ReferenceFile>();

            foreach (ReferenceFile file in files)
            {
                // Uses the same XliffReferenceSource prefix test as NeedsTranslationToLanguage.
                if (file.TypeName.StartsWith("XliffReferenceSource", StringComparison.OrdinalIgnoreCase))
                {
                    xliffReferencedFiles.Add(file);
                }
            }

            if (xliffReferencedFiles.Count > 0)
            {
                // If the asset has no AssetData, the note keeps its empty text.
                AssetData data = Data.AssetData;
                if (null != data)
                {
                    // This is the same export copy as in SerializeXliffSkeleton, so the note can
                    // name the file; whichever runs first sets FileName.
                    if (String.IsNullOrEmpty(data.FileName))
                    {
                        data.FileName = CopyAssetForExport(data.Id, LocalizableExportItem, assetFilesPath);
                    }

                    note.Author = "Jallavik extraction tool";
                    note.LanguageId = 1033;
                    // Example: brochure.pdf referenced by a.xlf and b.xlf gives "The file
                    // 'brochure.pdf' is generated from 'a.xlf, b.xlf'".
                    note.NoteText = String.Format("The file '{0}' is generated from '{1}'", data.FileName, string.Join(", ", xliffReferencedFiles.Select(n => n.Filename).ToArray()));
                }
            }
        } 
        #endregion
    }
}
