/*
 * Reads, saves and deletes landing page records through SQL Server stored procedures and list
 * views, and fills in each listed page's result page link from the form it embeds. GetList picks
 * the normal or preview view and lets the inherited list query map each row through GetColumnMap
 * and GetLandingPageDataFromReader. It then hands the results to ProcessList. ProcessList finds
 * the first form widget on each page, and MapResultPageUrlToLandingPage loads those forms in one
 * query through the lazily created form manager and copies each redirection link into the page's
 * result data. Upsert and Delete each open their own connection and log, then rethrow, any failure
 * they catch.
 */
namespace Jallavik.Cms.BusinessObjects.CampaignManagement
{
    using System;
    using System.Collections.Generic;
    using System.Data;
    using System.Data.SqlClient;
    using System.Linq;
    using System.Xml;
    using Jallavik.Cms.CampaignManagement;
    using Jallavik.Cms.Common;
    using Jallavik.Cms.Core.Content.DataIO;
    using PageBuilder;
    using FormData = Jallavik.Cms.FormData;

    /// <summary>
    /// Data Acces layer for Landing Page management.
    /// </summary>
    internal class LandingPageDal : ContentDal, ILandingPageDal
    {
        /// <summary>
        /// View to get Landing Page management content.
        /// </summary>
        private const string View_Landing_Pages = "landing_page_list_view";

        /// <summary>
        /// View to get Landing Page management content.
        /// </summary>
        private const string View_Landing_Pages_Preview = "landing_page_preview_list_view";

        /// <summary>
        /// To save Landing Page management content using API.
        /// </summary>
        private const string Proc_Save_Landing_Page = "landing_page_save";

        /// <summary>
        /// Stored procedure that removes a landing page for one language; Delete calls it with the
        /// content id and the request's content language.
        /// </summary>
        private const string LandingPageDeleteStoreProc = "cms_DeleteLandingPage";

        /// <summary>
        /// Backing field for FormManager; it stays null until the property is first read.
        /// </summary>
        private Jallavik.Cms.Content.IFormManager _formManager;

        /// <summary>
        /// Initializes a new instance of the LandingPageDal class.
        /// </summary>
        /// <param name="requestInformation">Represents request information</param>
        public LandingPageDal(Jallavik.Cms.Common.EkRequestInformation requestInformation)
            : base(requestInformation)
        {
        }

        /// <summary>
        /// Created on first access from the current request information and then reused for the
        /// life of this instance.
        /// </summary>
        private Jallavik.Cms.Content.IFormManager FormManager
        {
            get
            {
                return _formManager ?? (_formManager = ObjectFactory.GetForm(RequestInformation));
            }
        }

        #region Public Methods
        /// <summary>
        /// Deletes the landing page with the given content id in the request's current content
        /// language, not in a language chosen by the caller. Only SqlException is caught; it is
        /// logged and rethrown, so callers still see the failure.
        /// </summary>
        public void Delete(long id)
        {
            try
            {
                using (SqlConnection connection = new SqlConnection(RequestInformation.ConnectionString))
                {
                    using (SqlCommand command = connection.CreateCommand())
                    {
                        command.CommandText = LandingPageDeleteStoreProc;
                        command.CommandType = CommandType.StoredProcedure;
                        // The sizes 8 and 4 are the byte widths of the 64-bit id and the 32-bit
                        // language id.
                        command.Parameters.Add(SqlDbParameter.SqlInParameter("@p_Id", id, DbType.Int64, 8));
                        command.Parameters.Add(SqlDbParameter.SqlInParameter("@p_LanguageId", this.RequestInformation.ContentLanguage, DbType.Int32, 4));

                        connection.Open();
                        command.ExecuteNonQuery();
                    }
                }
            }
            catch (SqlException ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Inserts or updates one landing page through the save procedure in a single round trip;
        /// any exception is logged and rethrown.
        /// </summary>
        public void Upsert(LandingPageData landingPageData)
        {
            try
            {
                using (SqlConnection connection = new SqlConnection(RequestInformation.ConnectionString))
                {
                    using (SqlCommand command = connection.CreateCommand())
                    {
                        command.CommandText = Proc_Save_Landing_Page;
                        command.CommandType = CommandType.StoredProcedure;
                        command.Parameters.Add(SqlDbParameter.SqlInParameter("@content_id", landingPageData.Id, DbType.Int64, 8));
                        command.Parameters.Add(SqlDbParameter.SqlInParameter("@language_id", landingPageData.LanguageId, DbType.Int32, 4));
                        command.Parameters.Add(SqlDbParameter.SqlInParameter("@manifest_id", landingPageData.ManifestId, DbType.Guid, 16));
                        // When there is no result page data, neither result page parameter is
                        // added to the command.
                        if (landingPageData.ResultLandingPageData != null)
                        {
                            // Ids of zero or below are sent as 0, so a ResultPageId of -5 is saved
                            // as 0 while 120 is saved as 120.
                            command.Parameters.Add(landingPageData.ResultLandingPageData.ResultPageId > 0
                                ? SqlDbParameter.SqlInParameter("@resultpage_id", landingPageData.ResultLandingPageData.ResultPageId, DbType.Int64, 8)
                                : SqlDbParameter.SqlInParameter("@resultpage_id", 0, DbType.Int64, 8));
                            command.Parameters.Add(SqlDbParameter.SqlInParameter("@resultpagemanifest_id", landingPageData.ResultLandingPageData.ManifestId, DbType.Guid, 16));
                        }

                        // Null and empty text fields are all sent as empty strings, so each
                        // parameter size can be taken from the string length without a null check;
                        // a null TitleMetadata becomes an empty value of size 0.
                        string internalNotes = string.IsNullOrEmpty(landingPageData.InternalNotes) ? string.Empty : landingPageData.InternalNotes;
                        string internalSuccessCriteria = string.IsNullOrEmpty(landingPageData.SuccessCriteria) ? string.Empty : landingPageData.SuccessCriteria;
                        string titleMetadata = string.IsNullOrEmpty(landingPageData.TitleMetadata) ? string.Empty : landingPageData.TitleMetadata;
                        string descriptionMetadata = string.IsNullOrEmpty(landingPageData.DescriptionMetadata) ? string.Empty : landingPageData.DescriptionMetadata;
                        string keywordsMetadata = string.IsNullOrEmpty(landingPageData.KeywordsMetadata) ? string.Empty : landingPageData.KeywordsMetadata;
                        string screenshot = string.IsNullOrEmpty(landingPageData.Screenshot) ? string.Empty : landingPageData.Screenshot;

                        command.Parameters.Add(SqlDbParameter.SqlInParameter("@internal_notes", internalNotes, DbType.String, internalNotes.Length));
                        command.Parameters.Add(SqlDbParameter.SqlInParameter("@internal_success_criteria", internalSuccessCriteria, DbType.String, internalSuccessCriteria.Length));
                        command.Parameters.Add(SqlDbParameter.SqlInParameter("@title_metadata", titleMetadata, DbType.String, titleMetadata.Length));
                        command.Parameters.Add(SqlDbParameter.SqlInParameter("@description_metadata", descriptionMetadata, DbType.String, descriptionMetadata.Length));
                        command.Parameters.Add(SqlDbParameter.SqlInParameter("@keywords_metadata", keywordsMetadata, DbType.String, keywordsMetadata.Length));
                        command.Parameters.Add(SqlDbParameter.SqlInParameter("@screenshot", screenshot, DbType.String, screenshot.Length));
                        // Social channels are always saved as an empty string here, whatever the
                        // page data holds.
                        command.Parameters.Add(SqlDbParameter.SqlInParameter("@socialchannels", string.Empty, DbType.String, 0));

                        connection.Open();
                        command.ExecuteNonQuery();
                    }
                }
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Returns the landing pages matching the criteria, read from the preview view when
        /// isPreviewMode is true and from the normal view otherwise. The property arguments tell
        /// the inherited query which columns stand for folder, language, content type, published
        /// and archived state, and each row is finished by GetLandingPageDataFromReader. Result
        /// page URLs are added afterwards only when the list is non-empty and its first item is not
        /// null.
        /// </summary>
        public List<LandingPageData> GetList(LandingPageCriteria criteria, bool isPreviewMode = false)
        {
            Dictionary<LandingPageProperty, string> columnMap = this.GetColumnMap();
            List<LandingPageData> landingPageDataList = new List<LandingPageData>();
            try
            {
                string viewName = isPreviewMode ? View_Landing_Pages_Preview : View_Landing_Pages;
                landingPageDataList = this.GetList<LandingPageData, LandingPageProperty>(criteria, false, viewName, columnMap, LandingPageProperty.FolderId, LandingPageProperty.ContentLanguage, LandingPageProperty.ContentType, LandingPageProperty.Published, LandingPageProperty.IsArchived, true, isPreviewMode, this.GetLandingPageDataFromReader, false);
                if (landingPageDataList != null && landingPageDataList.Any() && landingPageDataList[0] != null)
                {
                    this.ProcessList(ref landingPageDataList);
                }
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
            return landingPageDataList;
        }

        /// <summary>
        /// Builds a map from each landing page id to the object id of the first association of the
        /// first form widget found in that page's stored layout. A page with form widgets linked to
        /// forms 7 and 9 maps to 7 alone, and pages without such a widget are skipped. The list is
        /// not replaced; its items are updated in place by MapResultPageUrlToLandingPage.
        /// </summary>
        private void ProcessList(ref List<LandingPageData> list)
        {
            if (list != null && list.Any())
            {
                var formIdListDictionary = new Dictionary<long, long>();
                var formIdList = new List<long>();
                foreach (var landingPage in list)
                {
                    // The Html field holds the serialized page layout that PageData restores,
                    // including its widgets.
                    var pageData = PageData.Restore(landingPage.Html);
                    // ControlURL is lowercased before matching, so "FormControl.ascx" and
                    // "formcontrol.ascx" both count as form widgets.
                    var formIds = pageData.Widgets != null
                        ? pageData.Widgets.Where(widget => widget != null && widget.ControlURL.ToLower().Contains("formcontrol.ascx"))
                            .Where(widget => widget.Associations != null
                                        && widget.Associations.Any())
                            .Select(widget => widget.Associations[0].ObjectId).ToList()
                        : null;

                    if (formIds == null || !formIds.Any())
                        continue;

                    formIdList.Add(formIds[0]);
                    // Dictionary.Add throws if the same landing page id appears twice in the list.
                    formIdListDictionary.Add(landingPage.Id, formIds[0]);
                }

                if (formIdList.Any() && formIdListDictionary.Any())
                {
                    this.MapResultPageUrlToLandingPage(ref list, formIdList, formIdListDictionary);
                }
            }
        }

        /// <summary>
        /// Loads all referenced forms with one In filter. For each form whose Teaser contains the
        /// "&lt;RedirectionLink" marker, matched case-sensitively, it sets the result page URL of
        /// every landing page mapped to that form. A page without result data gets a new
        /// ResultLandingPageData holding only the URL. For example, if pages 42 and 50 both map to
        /// form 7 and form 7 has a redirection link, both pages receive the same URL.
        /// </summary>
        private void MapResultPageUrlToLandingPage(ref List<LandingPageData> list, List<long> formIdList, Dictionary<long, long> landinPageAssociateFormIdList)
        {
            FormCriteria formCriteria = new FormCriteria();
            formCriteria.AddFilter(FormProperty.Id, CriteriaFilterOperator.In, formIdList);
            List<FormData> formDataList = FormManager.GetList(formCriteria);
            if (formDataList != null && formDataList.Any())
            {
                foreach (var formData in formDataList.Where(formData => formData.Teaser.IndexOf("<RedirectionLink", StringComparison.Ordinal) > -1))
                {
                    // A ref parameter cannot be used inside a lambda, so the list is copied to a
                    // local for the parallel body.
                    var landingPages = list;
                    var data = formData;
                    // Map entries are checked in parallel; because each entry has a distinct
                    // landing page key, each landing page is updated by at most one entry.
                    landinPageAssociateFormIdList.AsParallel().ForAll(x =>
                    {
                        var landinePageId = x.Key;
                        if (x.Value == data.Id)
                        {
                            var hLandingPage = landingPages.FirstOrDefault(l => landinePageId == l.Id);
                            if (hLandingPage != null)
                            {
                                if (hLandingPage.ResultLandingPageData != null)
                                {
                                    hLandingPage.ResultLandingPageData.ResultPageUrl = GetRedirectUrl(data.Teaser);
                                }
                                else
                                {
                                    hLandingPage.ResultLandingPageData = new ResultLandingPageData()
                                    {
                                        ResultPageUrl = GetRedirectUrl(data.Teaser)
                                    };
                                }
                            }
                        }
                    });
                }
            }
        }

        /// <summary>
        /// Parses the teaser as XML and returns the href of the first a element in document order,
        /// or an empty string when there is none. LoadXml throws on markup that is not well-formed
        /// XML, and that exception reaches GetList, which logs and rethrows it.
        /// </summary>
        private string GetRedirectUrl(string teaser)
        {
            XmlDocument document = new XmlDocument();
            document.LoadXml(teaser);
            var redirLink = document.SelectSingleNode("//a[1]");
            return (redirLink != null && redirLink.Attributes != null) ? redirLink.Attributes["href"].Value : string.Empty;
        }
        #endregion

        #region Private Methods
        /// <summary>
        /// Read a data record from LandingPage management content view and save values to LandingPageData object.
        /// </summary>
        /// <param name="landingPageData">Represents type of Landing Page management Object</param>
        /// <param name="reader">LandingPage management content view data stream to read the values</param>
        /// <returns>Returns landingPageData object</returns>
        internal LandingPageData GetLandingPageDataFromReader(LandingPageData landingPageData, System.Data.Common.DbDataReader reader)
        {
            try
            {
                landingPageData.InternalNotes = EkFunctions.ReadDbString(reader["internal_notes"]);
                // The manifest id columns are cast directly, so they must hold a value; a database
                // null fails the cast and is logged and rethrown.
                landingPageData.ManifestId = (Guid)reader["manifest_id"];

                landingPageData.SuccessCriteria = EkFunctions.ReadDbString(reader["internal_success_criteria"]);
                landingPageData.TitleMetadata = EkFunctions.ReadDbString(reader["title_metadata"]);
                landingPageData.DescriptionMetadata = EkFunctions.ReadDbString(reader["description_metadata"]);
                landingPageData.KeywordsMetadata = EkFunctions.ReadDbString(reader["keywords_metadata"]);
                landingPageData.Screenshot = EkFunctions.ReadDbString(reader["screenshot"]);
                // Result page data is always created here, even for a page with no result page, so
                // rows read through this method never leave it null.
                landingPageData.ResultLandingPageData = new ResultLandingPageData()
                {
                    ResultPageId = EkFunctions.ReadDbLong(reader["resultpage_id"]),
                    ManifestId = (Guid)reader["resultpagemanifest_id"]
                };
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
            return landingPageData;
        }

        /// <summary>
        /// Maps each landing page property to the view column the inherited list query uses for it,
        /// building a new dictionary on every call. EndDateAction and EndDateActionType both map to
        /// end_date_action.
        /// </summary>
        internal Dictionary<LandingPageProperty, string> GetColumnMap()
        {
            return new Dictionary<LandingPageProperty, string>()
            {
                { LandingPageProperty.InternalNotes, "internal_notes" },
                { LandingPageProperty.ManifestId, "manifest_id" },
                { LandingPageProperty.SuccessCriteria, "internal_success_criteria" },

                { LandingPageProperty.TitleMetadata, "title_metadata" },
                { LandingPageProperty.DescriptionMetadata, "description_metadata" },
                { LandingPageProperty.KeywordsMetadata, "keywords_metadata" },
                { LandingPageProperty.ResultPageManifestId, "resultpagemanifest_id" },
                { LandingPageProperty.Id, "content_id" },
                { LandingPageProperty.FolderId, "folder_id" },
                { LandingPageProperty.Title, "content_title" },
                { LandingPageProperty.ContentLanguage, "content_language" },
                { LandingPageProperty.DateCreated, "date_created" },
                { LandingPageProperty.LastEditDate, "last_edit_date" },
                { LandingPageProperty.UserId, "user_id" },
                { LandingPageProperty.LastEditLastName, "last_edit_lname" },
                { LandingPageProperty.LastEditFirstName, "last_edit_fname" },
                { LandingPageProperty.Status, "content_status" },
                { LandingPageProperty.ContentType, "content_type" },
                { LandingPageProperty.Published, "published" },
                { LandingPageProperty.IsArchived, "IsArchived" },
                { LandingPageProperty.GoLive, "go_live" },
                { LandingPageProperty.EndDate, "end_date" },
                { LandingPageProperty.EndDateAction, "end_date_action" },
                { LandingPageProperty.FolderPath, "FolderPath" },
                { LandingPageProperty.Path, "Path" },
                { LandingPageProperty.Searchable, "Searchable" },
                { LandingPageProperty.StagingHostDomainName, "staginghost_domain_name" },
                { LandingPageProperty.ProductionHostDomainName, "productionhost_domain_name" },
                { LandingPageProperty.EndDateActionType, "end_date_action" },
                { LandingPageProperty.InheritsPermissions, "inherit_permissions" },
                { LandingPageProperty.TemplateName, "template_name" },
                { LandingPageProperty.TemplateFileName, "template_filename" },
                { LandingPageProperty.Screenshot, "screenshot" },
                { LandingPageProperty.SocialChannels, "socialchannels" },
                { LandingPageProperty.ResultPageId, "resultpage_id" },
            };
        }
        #endregion
    }
}
