/*
 * Adapts one CMS content item to the localization pipeline. It loads the item's staged or
 * published data and writes its title, HTML, teaser, comment, manual alias, translatable metadata
 * and user-defined URL aliases as XLIFF skeleton groups, and it reads such a skeleton back into a
 * fresh content record. Export runs through Data and SerializeXliffSkeleton, and Properties,
 * ReferenceFiles, Notes and Counts draw on the same loaded metadata. Import must call
 * DeserializeXliffSkeleton before UpdateData, because that method replaces contentData and fills
 * the alias list that SubmitContent and SaveUrlAlias then write back. Several steps switch the
 * request's content language or user for a call and set it back in finally blocks.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using Jallavik.Cms;
using Jallavik.Cms.Content;
using Jallavik.Cms.Common;
using Jallavik.Cms.Localization;
using Jallavik.Cms.Library;
using Jallavik.Cms.Modules;
using Jallavik.Cms.Settings.UrlAliasing;
using Jallavik.Cms.Settings.UrlAliasing.DataObjects;

namespace Jallavik.Cms.BusinessObjects.Localization
{
    class LocalizableContent : ILocalizable
    {
        #region Fields

        /// <summary>
        /// Request context passed to every helper built in the constructor. SubmitContent and
        /// GetMetaTypeIdForLanguage change its ContentLanguage during a call and set it back in a
        /// finally block, so anything else using this object sees the switched language while those
        /// calls run.
        /// </summary>
        protected EkRequestInformation requestInfo;
        /// <summary>
        /// Backing fields for the lazily created alias services below. Each stays null until its
        /// property is first read and is then reused for the life of this object.
        /// </summary>
        private IAliasSettingsManager _aliasSettingsManager;
        private AliasSettings _aliasSettings;
        private IAliasManager _aliasManager;

        /// <summary>
        /// Localization database methods
        /// </summary>
        protected LocalizationObject locObj;

        /// <summary>
        /// Content system methods
        /// </summary>
        protected EkContent contentApi;

        /// <summary>
        /// Library system methods
        /// </summary>
        protected EkLibrary libraryApi;

        /// <summary>
        /// Module system methods
        /// </summary>
        private EkModule moduleApi;

        /// <summary>
        /// Location where asset files should be stored
        /// </summary>
        protected string assetFilesPath;

        /// <summary>
        /// List of referenced files (usually assets).
        /// </summary>
        private List<ReferenceFile> referenceFiles;

        /// <summary>
        /// List of notes that describe the content item.
        /// </summary>
        private List<NoteData> notes;

        /// <summary>
        /// List of translatable items contained in the content item and their word and page counts.
        /// </summary>
        private List<CountUnit> counts;

        /// <summary>
        /// List to hold UrlAlias objects read from the skeleton
        /// </summary>
        private List<AliasData> urlAliasList;

        /// <summary>
        /// Holds either the item loaded for export or the record built from an import skeleton. The
        /// Data getter fills it only while it is null, and DeserializeXliffSkeleton replaces it
        /// with a new object.
        /// </summary>
        internal ContentData contentData;

        /// <summary>
        /// NotTranslated also serves as the not-yet-loaded marker for the LocalizationState getter.
        /// An item whose real state is NotTranslated is therefore looked up again on every read.
        /// </summary>
        private LocalizationState locState = LocalizationState.NotTranslated;

        // We want to cache the mapping of metatype and language.  For example, metatypeId 1 may map to 3 for EN-US (1033), 4 for DE (1031), and 5 for FR (1012).
        // Key is metatypeId, value is another dictionary, where Key is languageId and value is metatypeId.
        private Dictionary<long, Dictionary<int, long>> metaTypeCache;

        /// <summary>
        /// Id used for content that may not be the latest version (for example, an older 
        /// approved version of a content item that has a newer checked-out version).
        /// </summary>
        private long propertyId = -1;

        /// <summary>
        /// Language id used when the data retrieval must hit a specific language, for example, 
        /// to get a particular version of a content item.
        /// </summary>
        private int propertyLanguageId = -1;

        #endregion // Fields


        #region Constructors

        /// <summary>
        /// Builds the localization, content, library and module helpers from the same request
        /// information and records the id and language; nothing is loaded here, because Data
        /// fetches the item on first use. Passing -1 for the id or language makes Id and LanguageId
        /// fall back to the loaded item's values once it exists.
        /// </summary>
        public LocalizableContent(
            EkRequestInformation reqInfo, LocalizableCmsObjectType translatableType, long id, int languageId)
        {
            requestInfo = reqInfo;
            locObj = new LocalizationObject(requestInfo);
            contentApi = new EkContent(requestInfo);
            libraryApi = new EkLibrary(requestInfo);
            moduleApi = new EkModule(requestInfo);

            propertyId = id;
            propertyLanguageId = languageId;
        }

        #endregion // Constructors


        #region ILocalizable Members

        /// <summary>
        /// Created on first use and cached. aliasSettings below reads the settings only once, so a
        /// change to alias settings after the first read is not seen by this object.
        /// </summary>
        private IAliasSettingsManager aliasSettingsManager
        {
            get
            {
                if (_aliasSettingsManager == null) { _aliasSettingsManager = ObjectFactory.GetAliasSettingsManager(requestInfo); };
                return _aliasSettingsManager;
            }
        }

        private AliasSettings aliasSettings
        {
            get
            {
                if (_aliasSettings == null) { _aliasSettings = aliasSettingsManager.Get(); };
                return _aliasSettings;
            }
        }

        /// <summary>
        /// Lazily created alias store. It reads user-defined aliases for export, and on import it
        /// adds and updates them.
        /// </summary>
        private IAliasManager aliasManager
        {
            get
            {
                if (_aliasManager == null) { _aliasManager = ObjectFactory.GetAliasManager(requestInfo); };
                return _aliasManager;
            }
        }

        /// <summary>
        /// Loads the item inside LocalizationCommon.UsingPreviewLanguage for LanguageId. It tries
        /// the staged version first and the published one second, and swallows exceptions from
        /// either lookup. When both yield nothing the field stays null, so the next read repeats
        /// both lookups; once an item is found it is cached and never refreshed.
        /// </summary>
        protected virtual ContentData Data
        {
            get
            {
                if (contentData == null)
                {
                    // 1. we must use the specified language if possible
                    // 2. we should try to get a preview version if possible
                    // 3. worst case we should report something about the existing latest version
                    LocalizationCommon.UsingPreviewLanguage(requestInfo, LanguageId,
                        delegate()
                        {
                            try
                            {
                                contentData = contentApi.GetContentById(Id, EkContent.ContentResultType.Staged);
                            }
                            catch { }

                            if (contentData == null)
                            {
                                try
                                {
                                    contentData = contentApi.GetContentById(Id, EkContent.ContentResultType.Published);
                                }
                                catch { }
                            }
                        });
                }

                return contentData;
            }
        }

        /// <summary>
        /// Reads Data directly, so this property and IsSmartForm throw a NullReferenceException
        /// when the item could not be loaded.
        /// </summary>
        protected bool IsForm
        {
            get { return Data.Type == EkConstants.CMSContentType_Forms; }
        }

        protected bool IsSmartForm
        {
            get { return Data.XmlConfiguration != null; }
        }

        /// <summary>
        /// Returns the constructor id unless that was -1 and an item is loaded, in which case the
        /// loaded item's id is used. With -1 and nothing loaded the result is -1. LanguageId below
        /// follows the same rule with the language id.
        /// </summary>
        public virtual long Id
        {
            get
            {
                return (propertyId != -1 || contentData == null) ? propertyId : (contentData.Id);
            }
        }

        public virtual int LanguageId
        {
            get
            {
                return (propertyLanguageId != -1 || contentData == null) ? propertyLanguageId : (contentData.LanguageId);
            }
        }

        /// <summary>
        /// The getters from here to ExpireDate return neutral defaults when the item cannot be
        /// loaded: an empty title, a null data object, zero items, MinValue for modification and
        /// go-live dates, and MaxValue for expiry.
        /// </summary>
        public virtual string Title
        {
            get { return (Data != null) ? Data.Title : string.Empty; }
        }

        public virtual object DataObject
        {
            get { return Data; }
        }

        public virtual int ItemCount
        {
            get { return (Data != null) ? 1 : 0; }
        }

        public virtual DateTime DateModified
        {
            get
            {
                return (Data != null) ? Data.DateModified : DateTime.MinValue;
            }
        }

        public virtual DateTime GoLiveDate
        {
            get
            {
                return (Data != null && Data.GoLiveDate.HasValue)
                    ? Data.GoLiveDate.Value
                    : DateTime.MinValue;
            }
        }

        public virtual DateTime ExpireDate
        {
            get
            {
                return (Data != null) ? Data.ExpireDate : DateTime.MaxValue;
            }
        }

        /// <summary>
        /// Form is tested before SmartForm, so a form whose data also carries an XML configuration
        /// is still classed as Form. TypeAbbrev below checks in the same order.
        /// </summary>
        public virtual LocalizationJobDataSet.LocalizationSkeletonRow.Types SkeletonType
        {
            get
            {
                return
                    IsForm ? LocalizationJobDataSet.LocalizationSkeletonRow.Types.Form :
                    IsSmartForm ? LocalizationJobDataSet.LocalizationSkeletonRow.Types.SmartForm :
                    LocalizationJobDataSet.LocalizationSkeletonRow.Types.Content;
            }
        }

        public virtual LocalizableCmsObjectType LocalizableType
        {
            get { return LocalizableCmsObjectType.Content; }
        }

        public virtual string TypeAbbrev
        {
            get
            {
                return IsForm ? "form" : IsSmartForm ? "data" : "cont";
            }
        }

        public virtual LocalizationState LocalizationState
        {
            get
            {
                if (this.locState == LocalizationState.NotTranslated)
                {
                    this.locState = locObj.GetContentLocalizationState(
                        LocalizableType,
                        this.Id,
                        this.Data
                        );
                }
                return this.locState;
            }
        }

        public virtual LocalizableItem LocalizableExportItem { get; set; }

        /// <summary>
        /// Returns true when no localization record exists for the target language. Otherwise it
        /// returns true only if some record whose source language equals this item's current
        /// language meets the condition below; records from other source languages never count. For
        /// example, one record with source language 1033 and DoNotTranslate false, checked against
        /// an item in 1033, gives true.
        /// </summary>
        public virtual bool NeedsTranslationToLanguage(int targetLanguageId)
        {
            List<LocalizationObjectData> localizationInfo = locObj.GetLocalizationObjectList(LocalizableType, this.Id, targetLanguageId);
            if (localizationInfo.Count > 0)
            {
                bool obsolete = false;

                foreach (LocalizationObjectData localizationObject in localizationInfo)
                {
                    // A copy still out, or translated from a source older than this one, is
                    // obsolete.
                    if (localizationObject.SourceLanguage == this.Data.LanguageId &&
                        (!localizationObject.DoNotTranslate || localizationObject.SourceDateModified < this.Data.DateModified))
                    {
                        obsolete = true;
                        break;
                    }
                }

                return obsolete;
            }

            return true;
        }

        /// <summary>
        /// Builds name/value pairs whose names match the ones DeserializeXliffSkeleton reads back
        /// from the tool block or the prop group, so renaming an entry on one side breaks the round
        /// trip. GoLiveDate is added only when the display go-live text is set, and ExpireDate only
        /// when it is neither MinValue nor MaxValue. All other entries are always present, and
        /// dates use the yyyy-MM-ddTHH:mm:ssZ pattern.
        /// </summary>
        public virtual List<NameValueString> Properties
        {
            get
            {
                List<NameValueString> properties = new List<NameValueString>(7);
                NameValueString keyValuePair;

                keyValuePair.Name = "Id";
                keyValuePair.Value = Data.Id.ToString();
                properties.Add(keyValuePair);

                keyValuePair.Name = "FolderId";
                keyValuePair.Value = Data.FolderId.ToString();
                properties.Add(keyValuePair);

                keyValuePair.Name = "DisplayLastEditDate";
                keyValuePair.Value = Data.DisplayLastEditDate;
                properties.Add(keyValuePair);

                keyValuePair.Name = "DateModified";
                keyValuePair.Value = Data.DateModified.ToString("yyyy-MM-ddTHH:mm:ssZ");
                properties.Add(keyValuePair);

                if (!string.IsNullOrEmpty(Data.DisplayGoLive))
                {
                    // The display go-live text is parsed with the culture whose id is the item's
                    // language, with user overrides enabled. A language id that is not a valid
                    // culture, or text that does not parse in that culture, throws here.
                    System.Globalization.CultureInfo ci = new System.Globalization.CultureInfo(Data.LanguageId, true);
                    DateTime goLive = DateTime.Parse(Data.DisplayGoLive, ci, System.Globalization.DateTimeStyles.AssumeLocal);
                    keyValuePair.Name = "GoLiveDate";
                    keyValuePair.Value = goLive.ToString("yyyy-MM-ddTHH:mm:ssZ");
                    properties.Add(keyValuePair);
                }

                if (Data.ExpireDate != DateTime.MinValue && Data.ExpireDate != DateTime.MaxValue)
                {
                    keyValuePair.Name = "ExpireDate";
                    keyValuePair.Value = Data.ExpireDate.ToString("yyyy-MM-ddTHH:mm:ssZ");
                    properties.Add(keyValuePair);
                }

                keyValuePair.Name = "ContentType";
                keyValuePair.Value = Data.Type.ToString();
                properties.Add(keyValuePair);

                keyValuePair.Name = "ContentSubType";
                // SubType is written as its integer value rather than its enum name, which matches
                // the GetValueAsInt read on import.
                keyValuePair.Value = Convert.ToInt32(Data.SubType).ToString();
                properties.Add(keyValuePair);

                keyValuePair.Name = "ContentStatus";
                keyValuePair.Value = Data.Status.ToString();
                properties.Add(keyValuePair);

                keyValuePair.Name = "UserId";
                keyValuePair.Value = Data.UserId.ToString();
                properties.Add(keyValuePair);

                return properties;
            }
        }

        /// <summary>
        /// Cached on first read. GetReferencedAssets copies files into assetFilesPath, so this must
        /// be read after a skeleton method has set that path; otherwise the copies get a null
        /// destination and that list is still cached.
        /// </summary>
        public virtual List<ReferenceFile> ReferenceFiles
        {
            get
            {
                if (this.referenceFiles == null)
                {
                    this.referenceFiles = GetReferencedAssets();
                }
                return this.referenceFiles;
            }
        }

        /// <summary>
        /// Notes and Counts below are likewise built once from the item's metadata and cached, so
        /// metadata changed after the first read is not reflected.
        /// </summary>
        public virtual List<NoteData> Notes
        {
            get
            {
                if (this.notes == null)
                {
                    this.notes = GetNotes();
                }
                return this.notes;
            }
        }

        public virtual List<CountUnit> Counts
        {
            get
            {
                if (this.counts == null)
                {
                    this.counts = GetCounts();
                }
                return this.counts;
            }
        }

        /// <summary>
        /// Create the skeleton data suitable for sharing for localization purposes.
        /// 
        /// This is the method used to prepare a content item (with all of its english 
        /// language properties) for export to an external system.
        /// 
        /// The values returned should be escaped XML (EXCEPT THE CDATA PARTS) using XmlSkeleton.MakeXmlSafe.
        /// </summary>
        public virtual string SerializeXliffSkeleton(XliffSkeleton skeleton)
        {
            // The asset path is stored before anything else so that a later read of ReferenceFiles
            // copies assets into this job's auxiliary folder.
            this.assetFilesPath = skeleton.AuxFilesPath;
            ContentData objContentData = this.Data;
            // An item that cannot be loaded yields an empty skeleton rather than an exception.
            if (objContentData == null)
            {
                return string.Empty;
            }

            StringBuilder result = new StringBuilder();

            // Each field becomes an xlf:group whose resname matches the XPath
            // DeserializeXliffSkeleton uses to read it back, and empty fields are left out
            // entirely. Plain-text fields such as Title, Comment, ManualAlias, metadata and
            // aliases go through MakeTextSafe, while Html, Teaser and the field list go through
            // MakeHtmlSafe.
            if (!string.IsNullOrEmpty(objContentData.Title))
            {
                result.Append("<xlf:group resname=\"Title\" maxwidth=\"200\" size-unit=\"char\"><skeleton>");
                result.Append(XliffSkeleton.MakeTextSafe(objContentData.Title));
                result.AppendLine("</skeleton></xlf:group>");
            }

            if (!string.IsNullOrEmpty(objContentData.Html))
            {
                result.Append("<xlf:group resname=\"Html\">");

                // Form and SmartForm
                if (IsSmartForm)
                {
                    // For a smart form, the field list is written before the skeleton element
                    // inside the Html group. When only the packaged design exists, the field list
                    // is built by running unpackageDesign.xslt and then DesignToFieldList.xslt
                    // from the ContentDesigner folder under the application path, and it is stored
                    // on the cached item so later calls reuse it. When neither exists, nothing
                    // extra is written.
                    if (!string.IsNullOrEmpty(objContentData.XmlConfiguration.FieldList) ||
                        !string.IsNullOrEmpty(objContentData.XmlConfiguration.PackageXslt))
                    {
                        if (string.IsNullOrEmpty(objContentData.XmlConfiguration.FieldList))
                        {
                            string rootPath = null;
                            string designUnpackaged = null;

                            // the package exists, but no field list exists.
                            rootPath = EkFunctions.QualifyURL(requestInfo.PhysicalAppPath, @"ContentDesigner/");
                            designUnpackaged = EkXml.XSLTransform(objContentData.XmlConfiguration.PackageXslt, EkFunctions.QualifyURL(rootPath, @"unpackageDesign.xslt"), true, false);
                            objContentData.XmlConfiguration.FieldList = EkXml.XSLTransform(designUnpackaged, EkFunctions.QualifyURL(rootPath, @"DesignToFieldList.xslt"), true, false);
                        }

                        result.AppendLine();
                        result.Append(XliffSkeleton.MakeHtmlSafe(objContentData.XmlConfiguration.FieldList));
                        result.AppendLine();
                    }
                }

                result.Append("<skeleton>");
                result.Append(XliffSkeleton.MakeHtmlSafe(objContentData.Html));
                result.AppendLine("</skeleton></xlf:group>");
            }

            if (!string.IsNullOrEmpty(objContentData.Teaser))
            {
                result.Append("<xlf:group resname=\"Teaser\"><skeleton>");
                result.Append(XliffSkeleton.MakeHtmlSafe(objContentData.Teaser));
                result.AppendLine("</skeleton></xlf:group>");
            }

            if (!string.IsNullOrEmpty(objContentData.Comment))
            {
                result.Append("<xlf:group resname=\"Comment\" maxwidth=\"255\" size-unit=\"char\"><skeleton>");
                result.Append(XliffSkeleton.MakeTextSafe(objContentData.Comment));
                result.AppendLine("</skeleton></xlf:group>");
            }

            if (!string.IsNullOrEmpty(objContentData.ManualAlias))
            {
                result.Append("<xlf:group resname=\"ManualAlias\"><skeleton>");
                result.Append(XliffSkeleton.MakeTextSafe(objContentData.ManualAlias));
                result.AppendLine("</skeleton></xlf:group>");
            }

            if (objContentData.MetaData != null && objContentData.MetaData.Length > 0)
            {
                StringBuilder metaResults = new StringBuilder();

                foreach (ContentMetaData metaObj in objContentData.MetaData)
                {
                    string metaTypeTitle = metaObj.Title != null ? metaObj.Title : string.Empty;
                    string metaTypeName = metaObj.Name != null ? metaObj.Name : string.Empty;

                    // Only metadata with text is exported. Entries are skipped when their type
                    // title is one of the listed non-text kinds, or when their name starts with
                    // xliff or xlf: in any case; names starting with Xliff are the ones GetNotes,
                    // GetCounts and the reference scans read. The metadata id becomes the resname,
                    // and on import it is read back as a long and mapped to the target language's
                    // metatype by GetMetaTypeIdForLanguage.
                    if (!string.IsNullOrEmpty(metaObj.Text) &&
                        metaTypeTitle != "boolean" &&
                        metaTypeTitle != "date" &&
                        metaTypeTitle != "select" &&
                        metaTypeTitle != "float" &&
                        metaTypeTitle != "double" &&
                        metaTypeTitle != "byte" &&
                        metaTypeTitle != "short" &&
                        metaTypeTitle != "integer" &&
                        metaTypeTitle != "long" &&
                        !metaTypeName.StartsWith("xliff", StringComparison.OrdinalIgnoreCase) &&
                        !metaTypeName.StartsWith("xlf:", StringComparison.OrdinalIgnoreCase))
                    {
                        metaResults.Append("<xlf:group resname=\"");
                        metaResults.Append(metaObj.Id.ToString());
                        metaResults.Append("\" maxwidth=\"500\" size-unit=\"char\" tellara:required=\"false\"><skeleton>");
                        metaResults.Append(XliffSkeleton.MakeTextSafe(metaObj.Text));
                        metaResults.AppendLine("</skeleton></xlf:group>");
                    }
                }

                // The MetaData wrapper is written only when at least one entry passed the filter,
                // so an item whose metadata is all excluded has no MetaData group.
                if (metaResults.Length > 0)
                {
                    result.Append("<xlf:group resname=\"MetaData\">");
                    result.Append(metaResults);
                    result.AppendLine("</xlf:group>");
                }
            }

            // Only user-defined aliases for this exact item id and language are exported. Each
            // alias id, default flag and enabled flag goes into an attribute, and the booleans are
            // formatted as True or False, which Boolean.Parse accepts on import.
            if (aliasSettings.IsAliasingEnabled) 
            {
                 AliasCriteria alisCriteria = new AliasCriteria();
                 alisCriteria.AddFilter(AliasProperty.TargetId, CriteriaFilterOperator.EqualTo, this.Id);
                 alisCriteria.AddFilter(AliasProperty.LanguageId, CriteriaFilterOperator.EqualTo, this.LanguageId);
                 alisCriteria.AddFilter(AliasProperty.AliasType, CriteriaFilterOperator.EqualTo, Common.EkEnumeration.AliasRuleType.UserDefined);
                 List<AliasData> aliasList = aliasManager.GetList(alisCriteria);

                if (aliasList.Count > 0) {
                    result.Append("<xlf:group resname=\"UrlAlias\">");
                    foreach(AliasData x in aliasList) {
                        result.Append(String.Format("<xlf:group resname=\"{0}\" isdefault=\"{1}\" isenable=\"{2}\"><skeleton>", x.Id, x.IsDefault, x.IsEnabled));
                        result.Append(XliffSkeleton.MakeTextSafe(x.Alias));
                        result.AppendLine("</skeleton></xlf:group>");
                    }
                    result.AppendLine("</xlf:group>");
                }
            }

            return result.ToString();
        }

        /// <summary>
        /// Read the skeleton data, storing the values in the new content item we will create.
        /// </summary>
        public virtual void DeserializeXliffSkeleton(XliffSkeleton skeleton)
        {
            // Starts from a new ContentData and an empty alias list, so nothing from a previously
            // loaded item carries over. From now on Data returns this record instead of querying
            // the CMS.
            this.assetFilesPath = skeleton.AuxFilesPath;
            contentData = new ContentData();
            urlAliasList = new List<AliasData>();
                
            try
            {
                ContentMetaData[] metaList = null;
                System.Xml.XPath.XPathNavigator node = null;
                System.Xml.XPath.XPathNodeIterator nodes = null;

                if (skeleton.XliffTool != null)
                {
                    // The skeleton can carry properties in either the tellara tool block or the xlf
                    // prop-group block. The tool block is preferred when both exist. Values
                    // missing from the skeleton fall back to content type Content, subtype Content
                    // and status "A".
                    this.contentData.Id = skeleton.GetValueAsLong(skeleton.XliffTool, "tellara:value[@name='Id']");
                    // In both property blocks the language comes from LanguageId, not from the
                    // skeleton, so the imported record takes this object's language.
                    this.contentData.LanguageId = this.LanguageId;
                    this.contentData.FolderId = skeleton.GetValueAsLong(skeleton.XliffTool, "tellara:value[@name='FolderId']");
                    this.contentData.DisplayLastEditDate = skeleton.GetValueAsString(skeleton.XliffTool, "tellara:value[@name='DisplayLastEditDate']");
                    string dateModifiedString = skeleton.GetValueAsString(skeleton.XliffTool, "tellara:value[@name='DateModified']");
                    DateTime dateModified;
                    // Each date is set only when present and parseable with the current culture;
                    // otherwise the ContentData default remains. The same pattern repeats for the
                    // go-live and expiry dates and in the prop-group branch.
                    if (!string.IsNullOrEmpty(dateModifiedString))
                    {
                        if (System.DateTime.TryParse(dateModifiedString, out dateModified))
                        {
                            this.contentData.DateModified = dateModified;
                        }
                    }
                    string goLiveDate = skeleton.GetValueAsString(skeleton.XliffTool, "tellara:value[@name='GoLiveDate']");
                    DateTime goLive;
                    if (!string.IsNullOrEmpty(goLiveDate))
                    {
                        if (System.DateTime.TryParse(goLiveDate, out goLive))
                        {
                            this.contentData.GoLiveDate = goLive;
                        }
                    }
                    string expireDateString = skeleton.GetValueAsString(skeleton.XliffTool, "tellara:value[@name='ExpireDate']");
                    DateTime expireDate;
                    if (!string.IsNullOrEmpty(expireDateString))
                    {
                        if (System.DateTime.TryParse(expireDateString, out expireDate))
                        {
                            this.contentData.ExpireDate = expireDate;
                        }
                    }
                    this.contentData.Type = skeleton.GetValueAsInt(skeleton.XliffTool, "tellara:value[@name='ContentType']", (int)EkConstants.CMSContentType_Content);
                    this.contentData.SubType = (Common.EkEnumeration.CMSContentSubtype)skeleton.GetValueAsInt(skeleton.XliffTool, "tellara:value[@name='ContentSubType']", Convert.ToInt32(Common.EkEnumeration.CMSContentSubtype.Content));
                    this.contentData.Status = skeleton.GetValueAsString(skeleton.XliffTool, "tellara:value[@name='ContentStatus']", "A");
                    this.contentData.UserId = skeleton.GetValueAsLong(skeleton.XliffTool, "tellara:value[@name='UserId']");
                }
                else if (skeleton.XliffPropGroup != null)
                {
                    // This branch reads the same names from xlf:prop elements by prop-type. If the
                    // skeleton has neither block, id, folder, language, type and status keep their
                    // ContentData defaults and only the body fields below are set.
                    this.contentData.Id = skeleton.GetValueAsLong(skeleton.XliffPropGroup, "xlf:prop[@prop-type='Id']");
                    this.contentData.LanguageId = this.LanguageId;
                    this.contentData.FolderId = skeleton.GetValueAsLong(skeleton.XliffPropGroup, "xlf:prop[@prop-type='FolderId']");
                    this.contentData.DisplayLastEditDate = skeleton.GetValueAsString(skeleton.XliffPropGroup, "xlf:prop[@prop-type='DisplayLastEditDate']");
                    string dateModifiedString = skeleton.GetValueAsString(skeleton.XliffPropGroup, "xlf:prop[@prop-type='DateModified']");
                    DateTime dateModified;
                    if (!string.IsNullOrEmpty(dateModifiedString))
                    {
                        if (System.DateTime.TryParse(dateModifiedString, out dateModified))
                        {
                            this.contentData.DateModified = dateModified;
                        }
                    }
                    string goLiveDate = skeleton.GetValueAsString(skeleton.XliffPropGroup, "xlf:prop[@prop-type='GoLiveDate']");
                    DateTime goLive;
                    if (!string.IsNullOrEmpty(goLiveDate))
                    {
                        if (System.DateTime.TryParse(goLiveDate, out goLive))
                        {
                            this.contentData.GoLiveDate = goLive;
                        }
                    }
                    string expireDateString = skeleton.GetValueAsString(skeleton.XliffPropGroup, "xlf:prop[@prop-type='ExpireDate']");
                    DateTime expireDate;
                    if (!string.IsNullOrEmpty(expireDateString))
                    {
                        if (System.DateTime.TryParse(expireDateString, out expireDate))
                        {
                            this.contentData.ExpireDate = expireDate;
                        }
                    }
                    this.contentData.Type = skeleton.GetValueAsInt(skeleton.XliffPropGroup, "xlf:prop[@prop-type='ContentType']", (int)EkConstants.CMSContentType_Content);
                    this.contentData.SubType = (Common.EkEnumeration.CMSContentSubtype)skeleton.GetValueAsInt(skeleton.XliffPropGroup, "xlf:prop[@prop-type='ContentSubType']", Convert.ToInt32(Common.EkEnumeration.CMSContentSubtype.Content));
                    this.contentData.Status = skeleton.GetValueAsString(skeleton.XliffPropGroup, "xlf:prop[@prop-type='ContentStatus']", "A");
                    this.contentData.UserId = skeleton.GetValueAsLong(skeleton.XliffPropGroup, "xlf:prop[@prop-type='UserId']");
                }

                // Body fields are read by the same resnames SerializeXliffSkeleton writes. For a
                // smart form only the skeleton element of the Html group is read back, not the
                // field list written before it.
                this.contentData.Title = skeleton.GetValueAsString(skeleton.XliffBody, "xlf:group[@resname='Title']/skeleton");
                this.contentData.Html = skeleton.GetValueAsString(skeleton.XliffBody, "xlf:group[@resname='Html']/skeleton");
                this.contentData.Teaser = skeleton.GetValueAsString(skeleton.XliffBody, "xlf:group[@resname='Teaser']/skeleton");
                this.contentData.Comment = skeleton.GetValueAsString(skeleton.XliffBody, "xlf:group[@resname='Comment']/skeleton");
                this.contentData.ManualAlias = skeleton.GetValueAsString(skeleton.XliffBody, "xlf:group[@resname='ManualAlias']/skeleton");
                
                // Each nested group becomes one metadata entry with only its id and text set. The
                // array is sized from the iterator count, and the iterator is advanced once per
                // slot before Current is read. With no MetaData group the array is set to null, so
                // SubmitContent sends no metadata.
                node = skeleton.SelectSingleNode(skeleton.XliffBody, "xlf:group[@resname='MetaData']");
                if (node != null)
                {
                    int count = 0;

                    nodes = skeleton.Select(node, "xlf:group[@resname]");
                    if (nodes != null)
                    {
                        count = nodes.Count;

                        metaList = new ContentMetaData[count];
                        this.contentData.MetaData = metaList;

                        for (int i = 0; i < count; i++)
                        {
                            nodes.MoveNext();
                            this.contentData.MetaData[i] = new ContentMetaData();
                            ContentMetaData metaObj = this.contentData.MetaData[i];
                            metaObj.Id = skeleton.GetValueAsLong(nodes.Current, "@resname");
                            metaObj.Text = skeleton.GetValueAsString(nodes.Current, "skeleton");
                        }
                    }
                }
                else
                {
                    this.contentData.MetaData = null;
                }
                
                // Alias groups are collected into urlAliasList for SaveUrlAlias. A missing
                // isdefault or isenable attribute reads as false. Any value other than true or
                // false, in any letter case, makes Boolean.Parse throw, and the catch below hands
                // that to EkException.
                node = skeleton.SelectSingleNode(skeleton.XliffBody, "xlf:group[@resname='UrlAlias']");
                if (node != null)
                {
                    int count = 0;

                    nodes = skeleton.Select(node, "xlf:group[@resname]");
                    if (nodes != null)
                    {
                        count = nodes.Count;

                        for (int i = 0; i <= count - 1; i++)
                        {
                            nodes.MoveNext();
                            long id = skeleton.GetValueAsLong(nodes.Current, "@resname");
                            string aliasText = skeleton.GetValueAsString(nodes.Current, "skeleton");
                            bool isdefault = Boolean.Parse(skeleton.GetValueAsString(nodes.Current, "@isdefault", "false"));
                            bool isenable = Boolean.Parse(skeleton.GetValueAsString(nodes.Current, "@isenable", "false"));
                            AliasData item = new AliasData { Id = id, Alias = aliasText, IsDefault = isdefault, IsEnabled = isenable };
                            urlAliasList.Add(item);                               
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                // Any failure is passed to EkException.ThrowException, and fields assigned before
                // the failure stay on contentData.
                EkException.ThrowException(ex);
            }
        }

        /// <summary>
        /// Commit new data to a SQL record.
        /// </summary>
        /// <param name="sourceLanguageId">The language id of the original content.</param>
        public virtual void UpdateData(int sourceLanguageId)
        {
            // Submit the new translated content back to Jallavik
            this.SubmitContent(sourceLanguageId, this.contentData);

            // Aliasing - let's set them in the database.
            if (aliasSettings.IsAliasingEnabled)
            {
                // Aliases are saved after the content is submitted, in the language from
                // LanguageId, and against the imported record's id. This relies on
                // DeserializeXliffSkeleton having filled urlAliasList.
                this.SaveUrlAlias(this.LanguageId);
            }
        }


        /// <summary>
        /// Writes the imported record into the CMS in its own language. It looks for an existing
        /// published version in that language and builds the keyed collection the content API
        /// expects. It then either adds new content, with the form and its library entry for forms,
        /// or saves over the existing version, and finally checks the content in and submits it
        /// according to the status.
        /// </summary>
        protected void SubmitContent(int originalLanguageID, ContentData objTranslatedContentData)
        {
            try
            {
                bool bAddToQuicklink = true;
                ContentData objSourceContentData = null;
                Microsoft.VisualBasic.Collection objContentData;
                Microsoft.VisualBasic.Collection formData = null;
                Microsoft.VisualBasic.Collection formFieldData = null;

                bool bIsForm = (EkConstants.CMSContentType_Forms == objTranslatedContentData.Type);

                int translatedLanguageID;
                long folderId;
                long contentId;
                string status;

                translatedLanguageID = objTranslatedContentData.LanguageId;
                folderId = objTranslatedContentData.FolderId;
                contentId = objTranslatedContentData.Id;
                status = objTranslatedContentData.Status;

                // A null result means no published version in the target language exists yet. That
                // choice decides below between AddNewContentv2_0 and SaveContentv2_0, and for an
                // existing version its folder overrides the folder from the skeleton.
                objSourceContentData = GetContentData(contentId, translatedLanguageID);

                // Get Jallavik Content data in content language ID if necessary
                if (bIsForm)
                {
                    // Form settings are read from the source-language form, so the translated form
                    // starts with the same title, mail settings and output options; the FormData
                    // value is stored under the FormOutput key.
                    requestInfo.ContentLanguage = originalLanguageID;
                    formData = moduleApi.GetFormById(contentId);

                    formFieldData = new Microsoft.VisualBasic.Collection();
                    formFieldData.Add(formData["FormTitle"], "FormTitle", null, null);
                    formFieldData.Add(formData["FormDescription"], "FormDescription", null, null);
                    formFieldData.Add(formData["MailTo"], "MailTo", null, null);
                    formFieldData.Add(formData["MailFrom"], "MailFrom", null, null);
                    formFieldData.Add(formData["MailCc"], "MailCc", null, null);
                    formFieldData.Add(formData["MailSubject"], "MailSubject", null, null);
                    formFieldData.Add(formData["MailPreamble"], "MailPreamble", null, null);
                    formFieldData.Add(formData["ContentID"], "ContentID", null, null);
                    formFieldData.Add(formData["SendXmlPacket"], "SendXmlPacket", null, null);
                    formFieldData.Add(formData["FormData"], "FormOutput", null, null);
                    formFieldData.Add(formData["Autofill"], "Autofill", null, null);
                    formFieldData.Add(formData["FolderID"], "FolderID", null, null);
                    formFieldData.Add(formData["EmailMessage"], "EmailMessage", null, null);

                    // With no target-language version, AddToQlink is sent as false and the library
                    // entry is created explicitly after the content is added.
                    if (objSourceContentData == null)
                    {
                        bAddToQuicklink = false;
                    }
                }

                // Create translated content (new version) in Jallavik database
                requestInfo.ContentLanguage = translatedLanguageID;
                objContentData = new Microsoft.VisualBasic.Collection();

                if (null != objTranslatedContentData.AssetData)
                {
                    objContentData.Add(objTranslatedContentData.AssetData.Id, "AssetID", null, null);
                    objContentData.Add(objTranslatedContentData.AssetData.FileName, "AssetFilename", null, null);
                    objContentData.Add(objTranslatedContentData.AssetData.Version, "AssetVersion", null, null);
                    objContentData.Add(objTranslatedContentData.AssetData.MimeType, "MimeType", null, null);
                    objContentData.Add(objTranslatedContentData.AssetData.FileExtension, "FileExtension", null, null);
                }
                objContentData.Add(objTranslatedContentData.Html, "ContentHtml", null, null);
                objContentData.Add(objTranslatedContentData.Title, "ContentTitle", null, null);
                objContentData.Add(objTranslatedContentData.Teaser, "ContentTeaser", null, null);
                objContentData.Add(objTranslatedContentData.Comment, "Comment", null, null);
                objContentData.Add(contentId, "ContentID", null, null);
                if (objSourceContentData != null)
                {
                    folderId = objSourceContentData.FolderId;
                }
                objContentData.Add(folderId, "FolderID", null, null);
                objContentData.Add(translatedLanguageID, "ContentLanguage", null, null);
                // Search text is the translated HTML with markup removed.
                objContentData.Add(Common.EkFunctions.RemoveHTML(objTranslatedContentData.Html), "SearchText", null, null);
                string goLiveDate = string.Empty;
                string endDate = string.Empty;
                Common.EkEnumeration.CMSEndDateAction endDateAction = Common.EkEnumeration.CMSEndDateAction.ContentUnchanged;
                // Status P takes GoLive, EndDate and the end action from the published
                // original-language version; if that version is missing, empty strings and
                // ContentUnchanged are sent. Other statuses use the imported dates, skip unset,
                // MinValue and MaxValue dates, and format them with the universal sortable
                // pattern. The end action is taken from the record only when an expiry date is
                // sent.
                if ("P" == status)
                {
                    // if "Submitted for Publication", copy dates from original language
                    // these fields do not get serialized.
                    ContentData origLangContentdata = GetContentData(contentId, originalLanguageID);
                    if (origLangContentdata != null)
                    {
                        goLiveDate = origLangContentdata.GoLive;
                        endDate = origLangContentdata.EndDate;
                        endDateAction = origLangContentdata.EndDateActionType;
                    }
                }
                else
                {
                    // format is suitable for the API
                    if (objTranslatedContentData.GoLiveDate.HasValue 
                        && objTranslatedContentData.GoLiveDate != DateTime.MinValue 
                        && objTranslatedContentData.GoLiveDate != DateTime.MaxValue)
                    {
                        goLiveDate = objTranslatedContentData.GoLiveDate.Value.ToString("u");
                    }

                    if (objTranslatedContentData.ExpireDate != DateTime.MinValue 
                        && objTranslatedContentData.ExpireDate != DateTime.MaxValue)
                    {
                        endDate = objTranslatedContentData.ExpireDate.ToString("u");
                        endDateAction = objTranslatedContentData.EndDateActionType;
                    }
                }
                objContentData.Add(goLiveDate, "GoLive", null, null);
                objContentData.Add(endDate, "EndDate", null, null);
                objContentData.Add((int)endDateAction, "EndDateAction", null, null);
                objContentData.Add(bAddToQuicklink, "AddToQlink", null, null);
                objContentData.Add(true, "IsSearchable", null, null);
                objContentData.Add(objTranslatedContentData.Type, "ContentType", null, null);
                objContentData.Add(objTranslatedContentData.SubType, "ContentSubType", null, null);

                // Handle any metadata.
                // Convert our metatype id for the original language into a metatype id for this language.
                if (objTranslatedContentData.MetaData != null && objTranslatedContentData.MetaData.Length > 0)
                {
                    // Each metadata id from the skeleton is mapped to the matching metatype in the
                    // target language, and entries without a match, where the result is 0, are
                    // dropped. The ContentMetadata key is added only when at least one entry
                    // survives. Each entry is a four-slot array holding null, the mapped type id,
                    // the content id and the text.
                    Microsoft.VisualBasic.Collection metadataList = new Microsoft.VisualBasic.Collection();
                    long metaLangId = 0;

                    foreach (ContentMetaData metaData in objTranslatedContentData.MetaData)
                    {
                        metaLangId = this.GetMetaTypeIdForLanguage(metaData.Id, translatedLanguageID);
                        if (metaLangId > 0)
                        {
                            object[] metaInner = new object[4];
                            metaInner[0] = null;
                            metaInner[1] = metaLangId;
                            metaInner[2] = contentId;
                            metaInner[3] = metaData.Text;
                            metadataList.Add(metaInner);
                        }
                    }

                    if (metadataList.Count > 0)
                    {
                        objContentData.Add(metadataList, "ContentMetadata", null, null);
                    }
                }

                MultiConfigData multiConfig = null;
                // Template and XML configuration ids are copied from the original-language item,
                // so the translation keeps the same configuration.
                multiConfig = contentApi.GetXmlConfig(objTranslatedContentData.Id, originalLanguageID);
                objContentData.Add(multiConfig.TemplateID, "MultiTemplateID");
                objContentData.Add(multiConfig.XmlID, "MultiXmlID");

                if (objSourceContentData == null)
                {
                    // add the content.
                    if (bIsForm && null != formFieldData)
                    {
                        // The form definition is added before the content.
                        moduleApi.AddNewForm(formFieldData);
                    }
                    contentId = contentApi.AddNewContentv2_0(objContentData);

                    // Add content to quicklink menu
                    if (bIsForm && !bAddToQuicklink)
                    {
                        // Creates the forms library entry for the folder's template with an ekfrm
                        // query parameter, added as the internal admin. For content id 42, a
                        // template file form.aspx gives form.aspx?ekfrm=42, and page.aspx?id=3
                        // gives page.aspx?id=3&ekfrm=42. The search for the question mark starts
                        // at index 1.
                        Microsoft.VisualBasic.Collection libraryData = new Microsoft.VisualBasic.Collection();
                        libraryData.Add("forms", "LibraryType", null, null);
                        libraryData.Add(2, "ContentType", null, null);
                        libraryData.Add(objTranslatedContentData.Title, "LibraryTitle", null, null);
                        libraryData.Add(folderId, "ParentID", null, null);
                        libraryData.Add(contentData.UserId, "UserID", null, null);
                        libraryData.Add(contentId, "ContentID", null, null);
                        Jallavik.Cms.TemplateData objTemplate = contentApi.GetTemplateByFolderID(folderId);
                        string formFileName = string.Format("{0}{1}ekfrm={2}",
                            objTemplate.FileName,
                            (objTemplate.FileName.IndexOf("?", 1) > -1) ? "&" : "?",
                            contentId);
                        libraryData.Add(formFileName, "LibraryFilename", null, null);
                        libraryApi.AddLibraryItemv2_0(libraryData, EkConstants.InternalAdmin);
                    }
                }
                else
                {
                    // update the source content.
                    try
                    {
                        // if there is locked info, and if it was links, save them to Jallavik:
                        ContentEditData data = null;
                        // The edit view of the item being saved supplies the LockedContentLink
                        // value sent with the save.
                        data = contentApi.GetContentForEditing(contentId);
                        objContentData.Add(data.LockedContentLink, "LockedContentLink");
                    }
                    catch (Exception)
                    {
                        // Locked content link is not essential; continue.
                    }
                        
                    contentApi.SaveContentv2_0(objContentData);
                }

                // At this point, Obsolete content has been updated, Draft and Approved content should be checked in.
                // Check content back in
                if (status != "O")
                {
                    // Obsolete (O) content stays checked out. A and P content is also submitted in
                    // the final folder id, which may be the existing translation's folder rather
                    // than the skeleton's.
                    contentApi.CheckIn(contentId);
                }

                // If "Approved" or "Submitted for Publication" submit for publication
                if ("A" == status || "P" == status)
                {
                    contentApi.SubmitForPublicationv2_0(contentId, folderId);
                }

                return;
            }
            catch (Exception ex)
            {
                EkException.ThrowException(ex);
                return;
            }
            finally
            {
                // Sets the original language rather than the value ContentLanguage had on entry,
                // and does so after a failure too.
                requestInfo.ContentLanguage = originalLanguageID;
            }
        }

        /// <summary>
        /// Returns the published version of an item in exactly the given language, read inside
        /// LocalizationCommon's language and elevation scopes. A result whose language differs from
        /// the one requested is discarded, and any exception also gives null. Callers treat null as
        /// no translation existing in that language.
        /// </summary>
        protected ContentData GetContentData(long contentId, int languageId)
        {
            ContentData objContentData = null;

            try
            {
                LocalizationCommon.UsingLanguage(requestInfo, languageId,
                    delegate()
                    {
                        LocalizationCommon.UsingElevation(requestInfo,
                            delegate()
                            {
                                objContentData = contentApi.GetContentById(contentId, EkContent.ContentResultType.Published);
                                if (objContentData != null && languageId != objContentData.LanguageId)
                                {
                                    objContentData = null;
                                }
                            }
                            );
                    }
                    );
            }
            catch (Exception)
            {
                objContentData = null;
            }

            return objContentData;
        }

        /// <summary>
        /// Import ALL id/languageId mappings stored
        /// </summary>
        protected void SaveUrlAlias(int languageId)
        {
            // Adds each imported alias whose text is not already among this item's aliases in the
            // given language, marking it as a user-defined content alias for this item. Matching
            // is by exact, case-sensitive text, so aliases differing only in case are added. The
            // current list is read before the additions, so newly added aliases are not in it.
            AliasCriteria alisCriteria = new AliasCriteria();
            alisCriteria.AddFilter(AliasProperty.TargetId, CriteriaFilterOperator.EqualTo, this.contentData.Id);
            alisCriteria.AddFilter(AliasProperty.LanguageId, CriteriaFilterOperator.EqualTo, languageId);
            List<AliasData> currentList = aliasManager.GetList(alisCriteria);

            List<string> existingAliases = currentList.Select(a => a.Alias).ToList();

            foreach (AliasData newAlias in urlAliasList.Where(t => !existingAliases.Contains(t.Alias)))
            {
                newAlias.Type = Common.EkEnumeration.AliasRuleType.UserDefined;
                newAlias.TargetType = Common.EkEnumeration.TargetType.Content;
                newAlias.TargetId = this.Data.Id;
                newAlias.LanguageId = languageId;
                aliasManager.Add(newAlias);
            }

            // default aliases are special:
            AliasData currPrimaryAlias = currentList.FirstOrDefault(a => a.IsDefault == true);
            AliasData importedPrimaryAlias = urlAliasList.FirstOrDefault(a => a.IsDefault == true);
            // When both sides have a default and the texts differ, the current default is demoted.
            // If the imported default already existed it is promoted here; if it was new, it was
            // added above with its imported IsDefault of true. For example, with current default a
            // and imported default b, a loses the flag and b becomes default. If either side has
            // no default, nothing changes.
            if (currPrimaryAlias != null &&
                importedPrimaryAlias != null &&
                currPrimaryAlias.Alias != importedPrimaryAlias.Alias)
            {
                currPrimaryAlias.IsDefault = false;
                aliasManager.Update(currPrimaryAlias);

                if (currentList.Any(t => t.Alias == importedPrimaryAlias.Alias))
                {
                    // we know its going to be updated to Primary now.
                    AliasData newPrimary = currentList.SingleOrDefault(t => t.Alias == importedPrimaryAlias.Alias);
                    // SingleOrDefault throws if two current aliases share this text.
                    newPrimary.IsDefault = true;
                    aliasManager.Update(newPrimary);
                }
            }
        }

        /// <summary>
        /// Maps a metatype id to the metatype with the same name, compared case-insensitively, in
        /// another language, and caches every language/id pair found for that source id. For
        /// example, if type 10 is named Keywords and the type list holds Keywords as 10 for 1033
        /// and as 12 for 1031, a call for 1031 caches both pairs and returns 12. With no match it
        /// returns 0 and caches nothing for that language, so the lookup runs again next time.
        /// </summary>
        protected long GetMetaTypeIdForLanguage(long typeId, int languageId)
        {
            long result = 0;
            int saveLanguage = -1;

            try
            {
                Dictionary<int, long> attributeIds = new Dictionary<int, long>();

                if (this.metaTypeCache == null)
                {
                    this.metaTypeCache = new Dictionary<long, Dictionary<int, long>>();
                }

                if (this.metaTypeCache.ContainsKey(typeId))
                {
                    attributeIds = this.metaTypeCache[typeId];
                }
                else
                {
                    attributeIds = new Dictionary<int, long>();
                    this.metaTypeCache.Add(typeId, attributeIds);
                }

                if (attributeIds.ContainsKey(languageId))
                {
                    result = attributeIds[languageId];
                }
                else
                {
                    // other meta-languages
                    saveLanguage = requestInfo.ContentLanguage;
                    // ContentLanguage is set to -1 for the lookups and restored in the finally
                    // below. The restore is skipped when the saved value was -1, which leaves it
                    // at -1 either way.
                    requestInfo.ContentLanguage = -1;
                    Microsoft.VisualBasic.Collection attribData = null;

                    long callerId = contentApi.RequestInformation.CallerId;
                    long userId = contentApi.RequestInformation.UserId;
                    try
                    {
                        // GetMetadataTypeByID runs with caller and user set to the internal admin
                        // on the content API's own request information. Both are put back in the
                        // finally even if the call throws.
                        contentApi.RequestInformation.CallerId = EkConstants.InternalAdmin;
                        contentApi.RequestInformation.UserId = EkConstants.InternalAdmin;

                        attribData = contentApi.GetMetadataTypeByID(typeId);
                    }
                    finally
                    {
                        contentApi.RequestInformation.CallerId = callerId;
                        contentApi.RequestInformation.UserId = userId;
                    }

                    if (attribData != null && attribData.Count > 0)
                    {
                        string typeName = Convert.ToString(attribData["MetaTypeName"]);
                        // All metadata types are listed and scanned. Each one whose name matches
                        // adds its language and id to the cache if that language is not cached
                        // yet, and the one in the requested language becomes the result.
                        Microsoft.VisualBasic.Collection listOfTypes = contentApi.GetMetadataTypes("id");

                        long foundId = 0;
                        int foundLang = 0;
                        foreach (Microsoft.VisualBasic.Collection attrib in listOfTypes)
                        {
                            if (Convert.ToString(attrib["MetaTypeName"]).ToLower() == typeName.ToLower())
                            {
                                foundId = Convert.ToInt64(attrib["MetaTypeID"]);
                                foundLang = Convert.ToInt32(attrib["MetaLanguage"]);
                                if (!attributeIds.ContainsKey(foundLang))
                                {
                                    attributeIds.Add(foundLang, foundId);
                                }
                                if (foundLang == languageId)
                                {
                                    result = foundId;
                                }
                            }
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                EkException.ThrowException(ex);
            }
            finally
            {
                if (saveLanguage != -1)
                {
                    requestInfo.ContentLanguage = saveLanguage;
                }
            }

            return result;
        }

        /// <summary>
        /// Get references to all objects referenced in the content.
        /// May return all references, or just submittable objects, depending on implementation choice.
        /// </summary>
        public virtual List<LocalizableItem> GetReferencedItems(LocalizableItem item)
        {
            // Follows every metadata reference whose name starts with Xliff. Linked CMS content
            // becomes a Content item and linked assets become a MediaAsset item, each for the same
            // languages as the given item and marked as referenced by it under the metadata name.
            // Other content types are skipped, and a repeated id produces a repeated item.
            List<LocalizableItem> results = new List<LocalizableItem>();

            ProcessContentReferences(results,
                delegate(string referenceTypeName)
                {
                    return referenceTypeName.StartsWith("Xliff", StringComparison.OrdinalIgnoreCase);
                },
                delegate(string referenceTypeName, ContentData assocContentData)
                {
                    LocalizableItem newItem = null;
                    if (EkConstants.IsCmsContentType(assocContentData.ContType, false))
                    {
                        newItem = new LocalizableItem(LocalizableCmsObjectType.Content, assocContentData.Id, item.LanguageIds);
                    }
                    else if (EkConstants.IsAssetContentType(assocContentData.ContType, false))
                    {
                        newItem = new LocalizableItem(LocalizableCmsObjectType.MediaAsset, assocContentData.Id, item.LanguageIds);
                    }

                    if (newItem != null)
                    {
                        newItem.AddReferencedBy(item, referenceTypeName);
                        results.Add(newItem);
                    }
                }
                );

            return results;
        }

        /// <summary>
        /// Used to retrieve the assets that has been referenced in a content metadata.
        /// Assets such as images and PDF files.
        /// </summary>
        private List<ReferenceFile> GetReferencedAssets()
        {
            // Only reference names starting with XliffReference or XliffGlossary count here, and
            // only assets that carry asset data. Each is copied into assetFilesPath with no
            // LocalizableItem, so CopyAssetForExport uses the Ignore behavior, and assets whose
            // copy returns no file name produce no entry.
            List<ReferenceFile> results = new List<ReferenceFile>();

            ProcessContentReferences(results,
                delegate(string referenceTypeName)
                {
                    return referenceTypeName.StartsWith("XliffReference", StringComparison.OrdinalIgnoreCase) ||
                        referenceTypeName.StartsWith("XliffGlossary", StringComparison.OrdinalIgnoreCase);
                },
                delegate(string referenceTypeName, ContentData assocContentData)
                {
                    if (!EkConstants.IsAssetContentType(assocContentData.ContType, false))
                    {
                        return;
                    }

                    AssetData refAsset = assocContentData.AssetData;
                    if (refAsset == null)
                    {
                        return;
                    }

                    string fileName = CopyAssetForExport(refAsset.Id, null, this.assetFilesPath);

                    if (string.IsNullOrEmpty(fileName))
                    {
                        return;
                    }

                    ReferenceFile reference;
                    reference.Filename = fileName;
                    reference.LanguageId = refAsset.Language;
                    reference.TypeName = referenceTypeName;
                    results.Add(reference);
                }
                );

            return results;
        }

        /// <summary>
        /// Walks the loaded item's metadata; a null item or empty metadata does nothing. Entries
        /// that pass the type test below, have text and whose name passes isContentReference are
        /// split on each character of their separator, and each positive numeric id is loaded as
        /// published content in this item's preview language and passed to procedure. For example,
        /// text " 12;abc;0;34 " with separator ";" loads items 12 and 34 only.
        /// </summary>
        private void ProcessContentReferences(IList list,
            Predicate<string> isContentReference, Action<string, ContentData> procedure)
        {
            ContentData contentData = this.Data;
            try
            {
                if (contentData != null && contentData.MetaData != null && contentData.MetaData.Length > 0)
                {
                    foreach (ContentMetaData metaData in contentData.MetaData)
                    {
                        if (metaData.Type.GetHashCode() == 4) // text (type integer)
                        {
                            string referenceIds = metaData.Text;
                            if (!string.IsNullOrEmpty(referenceIds))
                            {
                                string referenceTypeName = metaData.Name != null ? metaData.Name : string.Empty;

                                if (isContentReference(referenceTypeName))
                                {
                                    string[] assocIds = referenceIds.Trim().Split(
                                        metaData.Separator.ToCharArray(),
                                        StringSplitOptions.RemoveEmptyEntries);

                                    foreach (string assocIdText in assocIds)
                                    {
                                        long assocId = 0;
                                        if (long.TryParse(assocIdText, out assocId) && assocId > 0)
                                        {
                                            ContentData assocContentData = null;
                                            LocalizationCommon.UsingPreviewLanguage(requestInfo, this.LanguageId,
                                                delegate()
                                                {
                                                    assocContentData = contentApi.GetContentById(assocId, EkContent.ContentResultType.Published);
                                                }
                                                );

                                            if (assocContentData != null)
                                            {
                                                procedure(referenceTypeName, assocContentData);
                                            }
                                        }
                                    }
                                }
                            }
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                // Any exception, including one thrown by procedure, is passed to
                // EkException.ThrowException.
                EkException.ThrowException(ex);
            }
        }

        /// <summary>
        /// Collects each metadata entry whose name starts with XliffNote, in any case, and has
        /// text, as a note with an empty author and the metadata's language.
        /// </summary>
        private List<NoteData> GetNotes()
        {
            List<NoteData> results = new List<NoteData>();

            ContentData objContentData = this.Data;
            if (objContentData != null && objContentData.MetaData != null && objContentData.MetaData.Length > 0)
            {
                foreach (ContentMetaData metaObj in objContentData.MetaData)
                {
                    string metaTypeName = metaObj.Name != null ? metaObj.Name : string.Empty;

                    if (metaTypeName.StartsWith("XliffNote", StringComparison.OrdinalIgnoreCase))
                    {
                        string noteText = metaObj.Text;
                        if (!string.IsNullOrEmpty(noteText))
                        {
                            NoteData noteData;
                            noteData.Author = string.Empty;
                            noteData.LanguageId = metaObj.Language;
                            noteData.NoteText = noteText;
                            results.Add(noteData);
                        }
                    }
                }
            }

            return results;
        }

        /// <summary>
        /// Reads XliffCount metadata as integer counts, skipping text that is empty or not an
        /// integer. The unit defaults to Word and changes by the longer prefix: XliffCountPage
        /// gives Page, XliffCountCharacter gives Character and XliffCountLine gives Line. Any other
        /// XliffCount name, such as XliffCountWords, stays Word.
        /// </summary>
        private List<CountUnit> GetCounts()
        {
            List<CountUnit> results = new List<CountUnit>();

            ContentData objContentData = this.Data;
            if (objContentData != null && objContentData.MetaData != null && objContentData.MetaData.Length > 0)
            {
                foreach (ContentMetaData metaObj in objContentData.MetaData)
                {
                    string metaTypeName = metaObj.Name != null ? metaObj.Name : string.Empty;

                    if (metaTypeName.StartsWith("XliffCount", StringComparison.OrdinalIgnoreCase))
                    {
                        string countText = metaObj.Text;
                        int count = 0;
                        if (!string.IsNullOrEmpty(countText) && int.TryParse(countText, out count))
                        {
                            CountUnit countItem;
                            countItem.Count = count;
                            countItem.Unit = CountUnitType.Word;

                            if (metaTypeName.StartsWith("XliffCountPage", StringComparison.OrdinalIgnoreCase))
                            {
                                countItem.Unit = CountUnitType.Page;
                            }
                            else if (metaTypeName.StartsWith("XliffCountCharacter", StringComparison.OrdinalIgnoreCase))
                            {
                                countItem.Unit = CountUnitType.Character;
                            }
                            else if (metaTypeName.StartsWith("XliffCountLine", StringComparison.OrdinalIgnoreCase))
                            {
                                countItem.Unit = CountUnitType.Line;
                            }

                            results.Add(countItem);
                        }
                    }
                }
            }

            return results;
        }

        /// <summary>
        /// This helper method copies the asset to the destination folder and returns the
        /// path to the file.
        /// 
        /// The file name receives some modifications, such as URL hex-decoding and insertion
        /// of a unique identifier, in order to preserve all asset versions in a Job folder.
        /// </summary>
        /// <param name="assetID">The ID of the DMS asset</param>
        /// <param name="item">If non-null, this item can track itself as the referencer of the asset</param>
        /// <param name="destinationFolderPath">A path where the files will be exported to.</param>
        /// <returns>Path to the requested file.  Relative to the job.</returns>
        protected static string CopyAssetForExport(string assetID, LocalizableItem item, string destinationFolderPath)
        {
 
            // Looks up the asset's storage details from its id. The source path is the document
            // manager's storage location, the asset's storage folder, the path separator and the
            // asset's stored name.
            Jallavik.ASM.AssetConfig.AssetData assetInfo = new Jallavik.ASM.AssetConfig.AssetData();
            assetInfo.AssetDataFromAssetID(assetID);

            // CreateUniqueName is used only for an item with no referencers. With no item, or an
            // item already referenced by something, the Ignore behavior is passed to CopyFile.
            LocalizationCommon.CopyExistingFileBehavior copyFileBehavior = LocalizationCommon.CopyExistingFileBehavior.CreateUniqueName;
            if (item == null || item.ReferencedBy!= null && item.ReferencedBy.Count > 0)
            {
                copyFileBehavior = LocalizationCommon.CopyExistingFileBehavior.Ignore;
            }

            // An empty handle skips the copy and returns that empty value, which
            // GetReferencedAssets treats as no file.
            string fileName = assetInfo.Handle;
            if (!string.IsNullOrEmpty(fileName))
            {
                string fileNameWithPath = Jallavik.ASM.AssetConfig.DocumentManagerData.Instance.StorageLocation +
                    assetInfo.Storage + Jallavik.ASM.AssetConfig.ConfigManager.pathChar + assetInfo.Name;

                if (System.IO.File.Exists(fileNameWithPath))
                {
                    // The name returned by LocalizationCommon.CopyFile replaces the handle as the
                    // result.
                    fileName = LocalizationCommon.CopyFile(fileNameWithPath, destinationFolderPath, fileName, copyFileBehavior);
                }
                else if (Jallavik.ASM.AssetConfig.DocumentManagerData.Instance.LoadBalanced == 1)
                {
                    // When the stored file is missing, a load-balanced setup throws a
                    // not-yet-available message, and any other setup throws naming both the handle
                    // and the full path.
                    throw new Exception("You are running in load balanced environment your document will be available shortly");
                }
                else
                {
                    throw new Exception(string.Format("DMS asset file missing: '{0}' ({1})", fileName, fileNameWithPath));
                }
            }

            return fileName;
        }

        #endregion
    }
}
