/*
 * Reads calls to action from a published view or a preview view through the base ContentDal list
 * query, then completes each row from the XML held in its Html, letting the view's own columns
 * override the XML values. Writes and deletes the searchable row through two stored procedures,
 * each run on a new connection opened for that single call. GetColumnMap gives the
 * property-to-column map that the list calls pass to the base query. Failures are logged and
 * rethrown with `throw;`, so callers still receive the original exception and stack trace.
 */
namespace Jallavik.Cms.BusinessObjects.CampaignManagement
{
    using System;
    using System.Collections.Generic;
    using System.Data;
    using System.Data.Common;
    using System.Data.SqlClient;
    using System.Linq;
    using Jallavik.Cms.CampaignManagement;
    using Jallavik.Cms.Common;
    using Jallavik.Cms.Core.Content.DataIO;

    /// <summary>
    /// Data access layer for calls to action. A call to action is a content item whose Html holds
    /// the call to action serialized as XML; its searchable fields are kept beside it, one row per
    /// content id and language, and the list views join the two.
    /// </summary>
    internal class CallToActionDal : ContentDal, ICallToActionDal
    {
        /// <summary>
        /// View of published calls to action.
        /// </summary>
        private const string View_Call_To_Actions = "call_to_action_list_view";

        /// <summary>
        /// View of calls to action with their working copies.
        /// </summary>
        private const string View_Call_To_Actions_Preview = "call_to_action_preview_list_view";

        private const string Proc_Save_Call_To_Action = "call_to_action_save";

        private const string Proc_Delete_Call_To_Action = "cms_DeleteCallToAction";

        public CallToActionDal(EkRequestInformation requestInformation)
            : base(requestInformation)
        {
        }

        public List<CallToActionData> GetPreviewList(Criteria<CallToActionProperty> criteria)
        {
            // Preview reads the working-copy view with previewMode true. Neither list filters out
            // content the user cannot read, because both pass false.
            return this.GetList(criteria, false, View_Call_To_Actions_Preview, this.GetColumnMap(), true);
        }

        public List<CallToActionData> GetList(Criteria<CallToActionProperty> criteria)
        {
            // Same query as the preview list, but against the published view with previewMode
            // false.
            return this.GetList(criteria, false, View_Call_To_Actions, this.GetColumnMap(), false);
        }

        public List<CallToActionData> GetList(Criteria<CallToActionProperty> criteria, bool filterNonReadableContent, string tableName, Dictionary<CallToActionProperty, string> columnMap, bool previewMode = false)
        {
            return this.GetList<CallToActionData>(criteria, filterNonReadableContent, tableName, columnMap, previewMode);
        }

        /// <summary>
        /// The type parameter lets each row be built as a subclass of CallToActionData; the result
        /// is handed back typed as the base class.
        /// </summary>
        public List<CallToActionData> GetList<T>(Criteria<CallToActionProperty> criteria, bool filterNonReadableContent, string tableName, Dictionary<CallToActionProperty, string> columnMap, bool previewMode = false) where T : CallToActionData, new()
        {
            try
            {
                // Tells the base query which properties hold folder, language, type, published and
                // archived state. The row callback can cast to T because MapSqlReaderDataToCtaData
                // returns the very object it was given.
                List<T> list = this.GetList<T, CallToActionProperty>(criteria, filterNonReadableContent, tableName, columnMap,
                    CallToActionProperty.FolderId, CallToActionProperty.LanguageId, CallToActionProperty.Type, CallToActionProperty.IsPublished, CallToActionProperty.IsArchived,
                    true, previewMode, (data, reader) => (T)this.MapSqlReaderDataToCtaData(data, reader), false);
                // Cast then ToList builds a new List<CallToActionData>; each element is still its
                // T instance.
                return list.Cast<CallToActionData>().ToList();
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Completes a call to action read from a list view: the fields of its own (action type,
        /// destination, notes, screenshot) come from the XML that its Html holds; the view's
        /// columns, where it has them, win over the XML.
        /// </summary>
        public CallToActionData MapSqlReaderDataToCtaData(CallToActionData callToActionData, IDataReader reader)
        {
            // Stays null when Html is empty, is not XML, or fails to deserialize; in each of those
            // cases the record keeps only what the view supplied.
            CallToActionData stored = null;
            // Only Html that starts with '<' after leading white space is tried as XML. Plain text
            // skips the serializer entirely.
            if (!string.IsNullOrEmpty(callToActionData.Html) && callToActionData.Html.TrimStart().StartsWith("<"))
            {
                try
                {
                    stored = Utility.XmlDeserialize<CallToActionData>(callToActionData.Html);
                }
                catch (InvalidOperationException ex)
                {
                    EkException.LogException(ex);
                }
            }
            if (stored != null)
            {
                // Only these six fields come from the XML; the id, title and other view fields
                // stay as the base query set them.
                callToActionData.ActionTypeData = stored.ActionTypeData;
                callToActionData.LandingPageId = stored.LandingPageId;
                callToActionData.Destination = stored.Destination;
                callToActionData.IsOpenNewWindow = stored.IsOpenNewWindow;
                callToActionData.Notes = stored.Notes;
                callToActionData.Screenshot = stored.Screenshot;
            }
            // HasColumn needs a DbDataReader. With any other IDataReader, the XML values stand
            // unchanged.
            DbDataReader dbReader = reader as DbDataReader;
            if (dbReader != null)
            {
                // Each column is read only when the view has it. A view without the column keeps
                // the XML value; where the column is present it wins, e.g. XML landing page 7 and
                // column value 42 give 42.
                if (dbReader.HasColumn("landing_page_id"))
                {
                    callToActionData.LandingPageId = EkFunctions.ReadDbLong(reader["landing_page_id"]);
                }
                if (dbReader.HasColumn("destination"))
                {
                    callToActionData.Destination = EkFunctions.ReadDbString(reader["destination"]);
                }
                if (dbReader.HasColumn("screenshot"))
                {
                    callToActionData.Screenshot = EkFunctions.ReadDbString(reader["screenshot"]);
                }
            }
            return callToActionData;
        }

        /// <summary>
        /// Writes the searchable fields of a call to action (its content item is written by the
        /// content manager).
        /// </summary>
        public void AddOrUpdateCTAData(CallToActionData callToActionData, bool isPublished = true)
        {
            try
            {
                using (SqlConnection connection = new SqlConnection(RequestInformation.ConnectionString))
                {
                    using (SqlCommand command = connection.CreateCommand())
                    {
                        command.CommandText = Proc_Save_Call_To_Action;
                        command.CommandType = CommandType.StoredProcedure;
                        // Null unless the action type is ImageCTAData, in which case @image_id is
                        // 0.
                        ImageCTAData image = callToActionData.ActionTypeData as ImageCTAData;
                        command.Parameters.AddWithValue("@content_id", callToActionData.Id);
                        command.Parameters.AddWithValue("@language_id", callToActionData.LanguageId);
                        command.Parameters.AddWithValue("@landing_page_id", callToActionData.LandingPageId);
                        // Null text values are sent as empty strings.
                        command.Parameters.AddWithValue("@destination", callToActionData.Destination ?? string.Empty);
                        // With no action type data, the type is sent as 0 and the display text as
                        // empty.
                        command.Parameters.AddWithValue("@action_type", callToActionData.ActionTypeData != null ? (int)callToActionData.ActionTypeData.CallToActionType : 0);
                        command.Parameters.AddWithValue("@display_text", (callToActionData.ActionTypeData != null ? callToActionData.ActionTypeData.Text : null) ?? string.Empty);
                        command.Parameters.AddWithValue("@image_id", image != null ? image.ImageId : 0);
                        command.Parameters.AddWithValue("@notes", callToActionData.Notes ?? string.Empty);
                        command.Parameters.AddWithValue("@screenshot", callToActionData.Screenshot ?? string.Empty);
                        // isPublished defaults to true when the caller omits it.
                        command.Parameters.AddWithValue("@is_published", isPublished);

                        // The connection opens only after every parameter is set. The using blocks
                        // close it even if ExecuteNonQuery throws.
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
        /// Deletes the searchable fields of a call to action in every language.
        /// </summary>
        public void DeleteCTAData(long id)
        {
            try
            {
                using (SqlConnection connection = new SqlConnection(RequestInformation.ConnectionString))
                {
                    using (SqlCommand command = connection.CreateCommand())
                    {
                        command.CommandText = Proc_Delete_Call_To_Action;
                        command.CommandType = CommandType.StoredProcedure;
                        command.Parameters.AddWithValue("@p_Id", id);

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
        /// Maps each property to its column in the list views.
        /// </summary>
        internal Dictionary<CallToActionProperty, string> GetColumnMap()
        {
            // A new dictionary is built on each call, so a caller can change its copy without
            // affecting any other. Screenshot has no entry; it is read only by
            // MapSqlReaderDataToCtaData.
            return new Dictionary<CallToActionProperty, string>()
            {
                { CallToActionProperty.Id, "content_id" },
                { CallToActionProperty.FolderId, "folder_id" },
                { CallToActionProperty.Title, "content_title" },
                { CallToActionProperty.Status, "content_status" },
                { CallToActionProperty.Type, "content_type" },
                { CallToActionProperty.LanguageId, "content_language" },
                { CallToActionProperty.DateCreated, "date_created" },
                { CallToActionProperty.DateModified, "last_edit_date" },
                { CallToActionProperty.UserId, "user_id" },
                { CallToActionProperty.LastEditorLastName, "last_edit_lname" },
                { CallToActionProperty.LastEditorFirstName, "last_edit_fname" },
                { CallToActionProperty.IsPublished, "published" },
                { CallToActionProperty.GoLiveDate, "go_live" },
                { CallToActionProperty.ExpireDate, "end_date" },
                { CallToActionProperty.IsArchived, "IsArchived" },
                { CallToActionProperty.EndDateActionType, "end_date_action" },
                { CallToActionProperty.LandingPageId, "landing_page_id" },
                { CallToActionProperty.Destination, "destination" },
                { CallToActionProperty.DisplayText, "display_text" },
                { CallToActionProperty.ImageId, "image_id" },
                { CallToActionProperty.Notes, "notes" },
                { CallToActionProperty.IsSearchable, "Searchable" },
            };
        }
    }
}
