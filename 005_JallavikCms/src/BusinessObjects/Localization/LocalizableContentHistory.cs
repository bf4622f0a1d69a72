/*
 * Loads a past version of a content item, identified by a history id, as a ContentData object so
 * that it can take part in localization the way current content does. The constructor stores the
 * history id and passes -1 as the base id. Whenever that history id is not negative, the
 * overridden Data, Id and LocalizationState members take the history path. Data fetches the
 * version lazily through GetContentByHistoryId, which maps the keyed Collection from the content
 * API field by field and, for XML-linked content, fills the configuration through
 * GetXmlConfiguration. Both static loaders return null when the API result is empty, and they pass
 * any exception raised inside them to EkException.ThrowException.
 */
#region Using Directives

using System;
using System.Linq;
using System.Data.SqlClient;
using Microsoft.VisualBasic;

using Jallavik.Cms;
using Jallavik.Cms.BusinessObjects;
using Jallavik.Cms.Common;
using Jallavik.Cms.Localization;
using Jallavik.Cms.LocalizationJobDataSetTableAdapters;
using Jallavik.Cms.Site;
using Jallavik.Cms.Content;

#endregion

namespace Jallavik.Cms.BusinessObjects.Localization
{
    internal class LocalizableContentHistory : LocalizableContent
    {
        /// <summary>
        /// Cached history version. It stays null until Data loads it, and it stays null after a
        /// failed load, so the next read of Data tries again.
        /// </summary>
        private Jallavik.Cms.ContentData contentData;
       
        /// <summary>
        /// NotLocalizable also serves as the "not yet computed" marker for the LocalizationState
        /// getter, so a computed state of NotLocalizable is fetched again on every read.
        /// </summary>
        private LocalizationState locState = LocalizationState.NotLocalizable;
        /// <summary>
        /// -1 means there is no history id; any value above -1 sends Data and Id to the history
        /// version.
        /// </summary>
        private long historyId = -1;

        /// <summary>
        /// The translatableType argument is not passed on: the base gets
        /// LocalizableCmsObjectType.None and id -1, and the given id is kept only as historyId.
        /// </summary>
        public LocalizableContentHistory(Jallavik.Cms.Common.EkRequestInformation reqInfo, Jallavik.Cms.Localization.LocalizableCmsObjectType translatableType, long id, int languageId)
            : base(reqInfo, Jallavik.Cms.Localization.LocalizableCmsObjectType.None, -1, languageId)
        {
            this.historyId = id;
        }

        protected override Jallavik.Cms.ContentData Data
        {
            get
            {
                if (this.historyId > -1)
                {

                    // The version is loaded once, inside UsingLanguage for the item's language, so
                    // the API call runs in that language context. Any exception is swallowed,
                    // which leaves contentData null and makes the getter return null.
                    if (this.contentData == null)
                    {
                        LocalizationCommon.UsingLanguage(requestInfo, LanguageId, delegate {
                            try
                            {
                                contentData = GetContentByHistoryId(historyId, contentApi);
                            }
                            catch
                            {
                            }
                        });
                    }
                    return this.contentData;
                }
                else
                    return base.Data;
            }
        }

        /// <summary>
        /// Reports the id of the content item the history row belongs to (its ContentID column),
        /// not the history id. It falls back to the base id when there is no history id or the
        /// version failed to load.
        /// </summary>
        public override long Id
        {
            get
            {
                if (historyId > -1 && this.Data != null)
                    return this.Data.Id;
                else
                    return base.Id;
            }
        }

        public override LocalizationState LocalizationState
        {
            get
            {
                if (locState == LocalizationState.NotLocalizable)
                {
                    // Asks for the state of a ContentHistory object keyed by historyId and passes
                    // the loaded version along; reading Data here can trigger the lazy load.
                    locState = locObj.GetContentLocalizationState(LocalizableCmsObjectType.ContentHistory, historyId, Data);
                }
                return locState;
            }
        }

        /// <summary>
        /// Returns null when the history collection is empty. Each Convert call throws if a value
        /// cannot be converted, which sends control to the catch block.
        /// </summary>
        public static ContentData GetContentByHistoryId(long Id, Jallavik.Cms.Content.EkContent contentApi)
        {
            Collection oContentHistoryResult = null;
            ContentData objContentData = null;
            ContentMetaData[] objMetaData = null;

            try
            {
                oContentHistoryResult = contentApi.GetContentFromHistv2_0(Id);

                if (oContentHistoryResult.Count > 0)
                {
                    objContentData = new ContentData();
                    objContentData.Id = Convert.ToInt64(oContentHistoryResult["ContentID"]);
                    objContentData.Title = Convert.ToString(oContentHistoryResult["ContentTitle"]);
                    objContentData.Status = Convert.ToString(oContentHistoryResult["ContentStatus"]);
                    objContentData.Comment = Convert.ToString(oContentHistoryResult["Comment"]);
                    objContentData.DateCreated = Convert.ToDateTime(oContentHistoryResult["DateCreated"]);
                    objContentData.DisplayDateCreated = Convert.ToString(oContentHistoryResult["DisplayDateCreated"]);
                    objContentData.LastEditDate = Convert.ToString(oContentHistoryResult["LastEditDate"]);
                    objContentData.DisplayLastEditDate = Convert.ToString(oContentHistoryResult["DisplayLastEditDate"]);
                    objContentData.EditorFirstName = Convert.ToString(oContentHistoryResult["EditorFname"]);
                    objContentData.EditorLastName = Convert.ToString(oContentHistoryResult["EditorLname"]);
                    objContentData.LanguageId = Convert.ToInt32(oContentHistoryResult["ContentLanguage"]);
                    objContentData.FolderId = Convert.ToInt64(oContentHistoryResult["FolderID"]);
                    objContentData.Approver = Convert.ToString(oContentHistoryResult["Approvers"]);
                    objContentData.GoLive = Convert.ToString(oContentHistoryResult["GoLive"]);
                    objContentData.DisplayGoLive = Convert.ToString(oContentHistoryResult["DisplayGoLive"]);
                    objContentData.EndDate = Convert.ToString(oContentHistoryResult["EndDate"]);
                    objContentData.EndDateAction = Convert.ToInt32(oContentHistoryResult["EndDateAction"]);
                    objContentData.DisplayEndDate = Convert.ToString(oContentHistoryResult["DisplayEndDate"]);
                    objContentData.Type = Convert.ToInt32(oContentHistoryResult["ContentType"]);
                    // This is a direct cast, not a Convert call, so the stored value must already
                    // be boxed as the enum or its exact underlying type.
                    objContentData.SubType = (EkEnumeration.CMSContentSubtype)oContentHistoryResult["ContentSubType"];
                    objContentData.AssetData = new AssetData();
                    objContentData.AssetData.Id = Convert.ToString(oContentHistoryResult["AssetID"]);
                    objContentData.AssetData.Version = Convert.ToString(oContentHistoryResult["AssetVersion"]);
                    string strHtml = Convert.ToString(oContentHistoryResult["ContentHTML"]);
                    // Content of type 104 stores an XML block ending in </root> ahead of its HTML,
                    // and only that block is kept and turned into snippet HTML. Example: if
                    // </root> starts at index 50, the substring length is 50 + 7 = 57, which
                    // includes the 7-character closing tag.
                    if (objContentData.Type == 104)
                    {
                        string strXml = string.Empty;
                        strXml = strHtml.Substring(0, strHtml.IndexOf("</root>") + 7);
                        objContentData.Html = contentApi.CreateMultimediaSnippetHtml(ref strXml, objContentData.Id, objContentData.IsPrivate);
                    }
                    else
                    {
                        objContentData.Html = strHtml;
                    }
                    objContentData.Text = Convert.ToString(oContentHistoryResult["ContentText"]);
                    objContentData.Teaser = Convert.ToString(oContentHistoryResult["ContentTeaser"]);
                    // The key check comes first because indexing a Collection with a missing key
                    // throws. Only a positive id marks the XML configuration as inherited and
                    // loads it.
                    if ((Jallavik.Cms.Common.EkFunctions.DoesKeyExist(oContentHistoryResult, "XmlConfigID")) && (Convert.ToInt64(oContentHistoryResult["XmlConfigID"]) > 0))
                    {
                        objContentData.IsXmlInherited = true;
                        objContentData.XmlConfiguration = GetXmlConfiguration(Convert.ToInt64(oContentHistoryResult["XmlConfigID"]), contentApi);
                    }

                    // The template uses the same guarded lookup: a missing or non-positive
                    // TemplateID leaves TemplateConfiguration unset.
                    if ((Jallavik.Cms.Common.EkFunctions.DoesKeyExist(oContentHistoryResult, "TemplateID")) && (Convert.ToInt64(oContentHistoryResult["TemplateID"]) > 0))
                    {
                        objContentData.TemplateConfiguration = contentApi.GetTemplateInfoByID(Convert.ToInt64(oContentHistoryResult["TemplateID"]));
                    }

                    //Metadata
                    Collection col = (Collection)oContentHistoryResult["contentmetadata"];

                    // With no metadata rows, objMetaData stays null, so MetaData ends up null
                    // rather than an empty array.
                    if (col.Count > 0)
                    {
                        // Resizing a null array allocates a new array of the given length.
                        Array.Resize(ref objMetaData, col.Count);
                        for (int j = 0; j < col.Count; j++)
                        {
                            // A Microsoft.VisualBasic.Collection indexes from 1, hence j + 1. Each
                            // item is itself a keyed Collection of name and text.
                            Collection objItem = (Collection)col[j + 1];
                            ContentMetaData objMeta = new ContentMetaData();
                            objMetaData[j] = objMeta;
                            objMeta.Name = Convert.ToString(objItem["MetaTypeName"]);
                            objMeta.Text = Convert.ToString(objItem["MetaText"]);
                        }
                    }

                    objContentData.MetaData = objMetaData;
                }
            }
            catch (Exception ex)
            {
                // The return below is reached only if ThrowException returns instead of throwing.
                EkException.ThrowException(ex);
            }
            return objContentData;
        }


        /// <summary>
        /// Maps the Collection returned for an XML configuration id into XmlConfigData field by
        /// field, and returns null for an empty result.
        /// </summary>
        public static XmlConfigData GetXmlConfiguration(long Id, Jallavik.Cms.Content.EkContent contentApi)
        {
            Collection oContentResult = null;
            XmlConfigData objXmlConfigData = null;
            try
            {
                oContentResult = contentApi.GetXmlConfiguration(Id);
                if (oContentResult.Count > 0)
                {
                    objXmlConfigData = new XmlConfigData();
                    objXmlConfigData.Id = Convert.ToInt64(oContentResult["collectionId"]);
                    objXmlConfigData.Title = Convert.ToString(oContentResult["CollectionTitle"]);
                    objXmlConfigData.Description = Convert.ToString(oContentResult["CollectionDescription"]);
                    objXmlConfigData.EditXslt = Convert.ToString(oContentResult["EditXslt"]);
                    objXmlConfigData.SaveXslt = Convert.ToString(oContentResult["SaveXslt"]);
                    objXmlConfigData.Xslt1 = Convert.ToString(oContentResult["Xslt1"]);
                    objXmlConfigData.Xslt2 = Convert.ToString(oContentResult["Xslt2"]);
                    objXmlConfigData.Xslt3 = Convert.ToString(oContentResult["Xslt3"]);
                    objXmlConfigData.Xslt4 = Convert.ToString(oContentResult["Xslt4"]);
                    objXmlConfigData.Xslt5 = Convert.ToString(oContentResult["Xslt5"]);
                    objXmlConfigData.XmlSchema = Convert.ToString(oContentResult["XmlSchema"]);
                    objXmlConfigData.XmlNameSpace = Convert.ToString(oContentResult["XmlNameSpace"]);
                    objXmlConfigData.DateCreated = Convert.ToString(oContentResult["DateCreated"]);
                    objXmlConfigData.XmlAdvConfig = Convert.ToString(oContentResult["XmlAdvConfig"]);
                    objXmlConfigData.DisplayDateCreated = Convert.ToString(oContentResult["DisplayDateCreated"]);
                    objXmlConfigData.LastEditDate = Convert.ToDateTime(oContentResult["LastEditDate"]);
                    objXmlConfigData.DisplayLastEditDate = Convert.ToString(oContentResult["DisplayLastEditDate"]);
                    objXmlConfigData.EditorFirstName = Convert.ToString(oContentResult["EditorFName"]);
                    objXmlConfigData.EditorLastName = Convert.ToString(oContentResult["EditorLName"]);
                    objXmlConfigData.PhysicalPath = Convert.ToString(oContentResult["PhysicalPath"]);
                    objXmlConfigData.LogicalPath = Convert.ToString(oContentResult["LogicalPath"]);
                    objXmlConfigData.DefaultXslt = Convert.ToString(oContentResult["DefaultXslt"]);
                    objXmlConfigData.PackageXslt = Convert.ToString(oContentResult["PackageXslt"]);
                    objXmlConfigData.PackageDisplayXslt = Convert.ToString(oContentResult["PackageDisplayXslt"]);
                    // These two values are assigned without conversion, so the property types must
                    // accept the stored objects as they are.
                    objXmlConfigData.LogicalPathComplete = oContentResult["LogicalPathComplete"];
                    objXmlConfigData.PhysPathComplete = oContentResult["PhysPathComplete"];
                    objXmlConfigData.DesignStyleSheet = Convert.ToString(oContentResult["DesignStyleSheet"]);
                    objXmlConfigData.FieldList = Convert.ToString(oContentResult["FieldList"]);
                }
            }
            catch (Exception ex)
            {
                // Exceptions are passed on in the same way as in GetContentByHistoryId.
                EkException.ThrowException(ex);
            }
            return objXmlConfigData;
        }
    }
}
