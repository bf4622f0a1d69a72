/*
 * Reads and writes form definitions and form submissions in the CMS database through ADO.NET
 * SqlClient, opening a new connection for each call from the request's connection string. Listing
 * calls hand a criteria object, a property-to-column map and a source name to PopulateCommand,
 * then read a page of rows followed by a total-count result set into the criteria's PagingInfo.
 * The submission list adds a third query that joins the stored field values onto the same page of
 * submissions. Add and Update first write the content record through the content manager field and
 * then the form row through a stored procedure. Submitting data first allocates a submission id,
 * then inserts one row per field.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.Linq;
using System.Text;
using Jallavik.Cms.Common;
using Jallavik.Cms.Content;
using Jallavik.Cms.DataIO;

namespace Jallavik.Cms.Core.Content.DataIO
{
    /// <summary>
    /// Data access for forms; it takes RequestInformation and GetTableMaxID from BaseBusinessDal
    /// and keeps no state beyond the content manager field.
    /// </summary>
    internal class FormDal : BaseBusinessDal
    {
        #region Constants

        /// <summary>
        /// Source name handed to PopulateCommand when listing submissions; the select it produces
        /// must expose form_data_id and content_language, because the child query in GetFormDataSql
        /// joins on both.
        /// </summary>
        const string View_SubmittedFormList = "cms_formsubmissionview ";
        /// <summary>
        /// Table name passed to cms_getnexttableid when allocating a submission id; the join in
        /// GetFormDataSql names the same table directly.
        /// </summary>
        const string View_SubmittedFormData = "form_data_tbl";
        /// <summary>
        /// Source read by GetList and GetItem; its columns are the ones named in GetFormColumnMap
        /// and read by GetFormDataFromReader.
        /// </summary>
        const string View_FormList = "cms_FormListView";
        /// <summary>
        /// Stored procedure that SubmitFormData runs once per field.
        /// </summary>
        const string SubmitFormDataProc = "cms_addformdata";

        #endregion Constants

        #region Constructor

        /// <summary>
        /// Every query in this class uses the connection string of the request information passed
        /// here.
        /// </summary>
        public FormDal(EkRequestInformation requestInformation)
            : base(requestInformation) { }

        #endregion Constructor

        #region Properties

        /// <summary>
        /// Built when the DAL is constructed, from request information fetched through the
        /// ObjectFactory provider rather than the instance given to the constructor; Add and Update
        /// use it to write the content side of a form.
        /// </summary>
        private IContentManager contentManager = Jallavik.Cms.ObjectFactory.GetContent(Jallavik.Cms.ObjectFactory.GetRequestInfoProvider().GetRequestInformation());

        #endregion Properties

        #region Implementation of IForm

        #region GetSubmittedFormList

        /// <summary>
        /// Get list of FormSubmittedData
        /// </summary>
        /// <param name="criteria">FormSubmittedCriteria</param>
        /// <returns>List[FormSubmittedData]</returns>
        public List<FormSubmittedData> GetSubmittedFormList(FormSubmittedCriteria criteria)
        {
            // Keyed by form_data_id, so duplicate submission rows collapse to the first one read,
            // and the field rows of the third result set can find the submission they belong to.
            var formSubmittedData = new Dictionary<long, FormSubmittedData>();
            var formSubmittedColumnMap = GetFormSubmittedColumnMap();
            List<FormSubmittedData> formSubmittedDataList;

            try
            {
                using (SqlConnection connection = new SqlConnection(this.RequestInformation.ConnectionString))
                {
                    using (SqlCommand command = connection.CreateCommand())
                    {
                        // PopulateCommand builds the paged select followed by a count query; the
                        // text is extended below, so the reads must follow that order: submission
                        // rows, then the count, then field values.
                        criteria.PopulateCommand(command, formSubmittedColumnMap, View_SubmittedFormList);

                        var commandText = command.CommandText;

                        //Strip out the count(*) stuff
                        int startIndex =
                            commandText.IndexOf("Select count(*)", 0, StringComparison.OrdinalIgnoreCase);
                        // IndexOf returns -1 when no count query is present, which leaves the text
                        // unchanged; otherwise everything from the count query on is dropped so
                        // only the page select gets nested. For text "A Select count(*) B", only
                        // "A " is kept.
                        if (startIndex > 0)
                        {
                            commandText = commandText.Remove(startIndex, commandText.Length - startIndex);
                        }

                        // Wraps the page select as a derived table joined to form_data_tbl, so the
                        // field rows returned belong only to the submissions on the current page.
                        var childCommand = String.Format(GetFormDataSql(), commandText);

                        // Appended to the full original text, count query included, so the batch
                        // returns three result sets in the order they are read below.
                        command.CommandText = command.CommandText + "\r\n" + childCommand;

                        // CloseConnection closes the connection when the reader is disposed.
                        connection.Open();
                        using (var reader = command.ExecuteReader(CommandBehavior.CloseConnection))
                        {
                            while (reader.Read())
                            {
                                var item = GetSubmittedFormDataFromReader(reader);
                                if (!formSubmittedData.ContainsKey(item.Id))
                                {
                                    formSubmittedData.Add(item.Id, item);
                                }
                            }

                            // The second result set holds the total from PopulateCommand's count
                            // query; GetInt32 needs at least one row holding an int value.
                            reader.NextResult();
                            // Move to 1st record of second result set
                            reader.Read();
                            // retrieve the total number of records from the 1st row of the 2nd result set
                            criteria.PagingInfo.TotalRecords = reader.GetInt32(0);

                            reader.NextResult();
                            // Add all the formfields to their respective instances in the dictionary
                            while (reader.Read())
                            {
                                var formDataId = EkFunctions.ReadDbLongNumber(reader["form_data_id"], 0L);
                                // Every form_data_id here comes through the join on the page
                                // query, so the key is expected to be present; the dictionary
                                // indexer throws KeyNotFoundException when it is not.
                                var item = formSubmittedData[formDataId];
                                if (item != null)
                                {
                                    // DataItems is an array, so appending a field means copying
                                    // the existing items into a list, adding the new one and
                                    // storing a new array; fields end up in result-set order.
                                    var formFieldDataItems = new List<FormFieldDataItem>();
                                    if (item.DataItems != null)
                                    {
                                        formFieldDataItems.AddRange(item.DataItems);
                                    }
                                    var formFieldDataItem = GetFormDataItemFromReader(reader);
                                    formFieldDataItems.Add(formFieldDataItem);

                                    item.DataItems = formFieldDataItems.ToArray();
                                }
                            }
                        }
                    }
                }
            }
            catch
            {
                // Rethrows the exception unchanged, keeping its stack trace.
                throw;
            }

            formSubmittedDataList = new List<FormSubmittedData>();
            // An empty page yields an empty list, never null.
            if (formSubmittedData.Count > 0)
            {
                formSubmittedDataList = formSubmittedData.Values.ToList();
            }
            return formSubmittedDataList;
        }

        #endregion GetSubmittedFormList

        #region GetList

        /// <summary>
        /// Get list of FormData
        /// </summary>
        /// <param name="criteria">FormCriteria</param>
        /// <returns>List[FormData]</returns>
        public List<FormData> GetList(FormCriteria criteria)
        {
            var formList = new List<FormData>();
            var columnMap = GetFormColumnMap();

            try
            {
                using (SqlConnection connection = new SqlConnection(this.RequestInformation.ConnectionString))
                {
                    using (SqlCommand command = connection.CreateCommand())
                    {
                        // The criteria supplies the filters and paging; the column map translates
                        // each FormProperty into a column of the form list view.
                        criteria.PopulateCommand(command, columnMap, View_FormList);
                        connection.Open();
                        using (var reader = command.ExecuteReader(CommandBehavior.CloseConnection))
                        {
                            // The first result set is the page of forms, each row mapped by
                            // GetFormDataFromReader.
                            while (reader.Read())
                            {
                                formList.Add(GetFormDataFromReader(reader));
                            }
                            reader.NextResult();
                            // Move to 1st record of second result set
                            reader.Read();
                            // retrieve the total number of records from the 1st row of the 2nd result set
                            criteria.PagingInfo.TotalRecords = reader.GetInt32(0);
                        }
                    }
                }
            }
            catch
            {
                throw;
            }

            return formList;
        }

        #endregion GetList

        #region GetItem

        /// <summary>
        /// Get item of FormData by specific id and languageid
        /// </summary>
        /// <param name="formId">id</param>
        /// <param name="langId">languageid</param>
        /// <returns>FormData</returns>
        public FormData GetItem(long formId, long langId)
        {
            // A blank FormData is returned, not null, when no form matches the id and language;
            // when several rows match, the first is used.
            var formData = new FormData();
            var criteria = new FormCriteria();
            criteria.AddFilter(FormProperty.FormId, CriteriaFilterOperator.EqualTo, formId);
            criteria.AddFilter(FormProperty.LanguageId, CriteriaFilterOperator.EqualTo, langId);

            // Goes through GetList, so the count result set is also read and stored on this local
            // criteria's PagingInfo, which is not returned.
            var formList = GetList(criteria);
            if (formList.Count > 0)
            {
                formData = formList[0];
            }
            return formData;
        }

        #endregion GetItem

        #region Add

        /// <summary>
        /// Save FormData to db
        /// </summary>
        /// <param name="formData">FormData</param>
        /// <returns>FormData</returns>
        public FormData Add(FormData formData)
        {
            try
            {
                ContentData formContent = formData;
                String storedataTo = formData.StoreDataTo;
                if (formContent != null)
                {
                    // GetHashCode on an enum value returns its underlying integer, so ContType
                    // receives the Forms type code.
                    formContent.ContType = Common.EkEnumeration.CMSContentType.Forms.GetHashCode();
                    // The content record is created first; a positive id from it becomes the form
                    // id, otherwise the id is taken from GetTableMaxID on form_tbl.
                    long formId = contentManager.Add(formContent).Id;
                    if (formId > 0)
                    {
                        formData.Id = formId;
                    }
                    else
                    {
                        formData.Id = this.GetTableMaxID("form_tbl", 1);

                    }
                }
                else
                {
                    throw new Exception("Content Data is corrupt.");
                }

                // A submission limit without a count is rejected before any form row is written.
                if (formData.LimitSubmissions)
                {
                    if (formData.AllowedNumberOfSubmissions.HasValue == false)
                    {
                        throw new Exception("LimitSubmissions is set to true, but the AllowedNumberOfSubmissions Property has not been set.");
                    }
                }
                // The limit is appended to StoreDataTo, for example "mail" with a limit of 5
                // becomes "mail,$5". The @form_data parameter below is declared without a size.
                if (formData.LimitSubmissions)
                {
                    storedataTo = storedataTo + ",$" + formData.AllowedNumberOfSubmissions.ToString();
                }
                using (SqlConnection connection = new SqlConnection(this.RequestInformation.ConnectionString))
                {
                    using (SqlCommand command = connection.CreateCommand())
                    {
                        // cms_addnewform receives the id chosen above together with the content
                        // id; each text parameter carries the size given beside it.
                        command.CommandText = "cms_addnewform";
                        command.Parameters.Add(SqlDbParameter.SqlInParameter("@form_id", formData.Id, DbType.Int64, 8));
                        command.Parameters.Add(SqlDbParameter.SqlInParameter("@content_language", formData.LanguageId, DbType.Int32, 4));
                        command.Parameters.Add(SqlDbParameter.SqlInParameter("@form_title", formData.Title, DbType.String, 75));
                        command.Parameters.Add(SqlDbParameter.SqlInParameter("@form_description", formData.Description, DbType.String, 255));
                        command.Parameters.Add(SqlDbParameter.SqlInParameter("@mail_to", formData.MailTo, DbType.String, 255));
                        command.Parameters.Add(SqlDbParameter.SqlInParameter("@mail_from", formData.MailFrom, DbType.String, 75));
                        command.Parameters.Add(SqlDbParameter.SqlInParameter("@mail_cc", formData.MailCc, DbType.String, 255));
                        command.Parameters.Add(SqlDbParameter.SqlInParameter("@mail_subject", formData.MailSubject, DbType.String, 128));
                        command.Parameters.Add(SqlDbParameter.SqlInParameter("@mail_preamble", formData.MailPreamble, DbType.String, 128));
                        command.Parameters.Add(SqlDbParameter.SqlInParameter("@content_id", formContent.Id, DbType.Int64, 8));
                        command.Parameters.Add(SqlDbParameter.SqlInParameter("@send_xml_packet", formData.SendXmlPacket, DbType.Int32, 4));
                        command.Parameters.Add(SqlDbParameter.SqlInParameter("@form_data", storedataTo, DbType.String));
                        command.Parameters.Add(SqlDbParameter.SqlInParameter("@autofill", formData.Autofill, DbType.Int32, 4));
                        command.Parameters.Add(SqlDbParameter.SqlInParameter("@email_message", formData.EmailMessage, DbType.String));

                        // Parameters are added before CommandType is set; the type only matters
                        // once the command executes.
                        command.CommandType = CommandType.StoredProcedure;
                        connection.Open();
                        command.ExecuteNonQuery();
                    }
                }

            }
            catch
            {
                throw;
            }
            // Returns the same instance that was passed in, with its Id filled in.
            return formData;
        }

        #endregion Add

        #region Update

        /// <summary>
        /// Update FormData by specific id and languageId
        /// </summary>
        /// <param name="formData">FormData</param>
        /// <returns>FormData</returns>
        public FormData Update(FormData formData)
        {
            try
            {
                // Update the content record:
                ContentData formContent = formData;
                string storedataTo = formData.StoreDataTo;
                if (formContent != null)
                {
                    // The content record is updated first, then the form row.
                    contentManager.Update(formContent);
                }

                // Same rule as Add: limited submissions need a count, and the count is appended to
                // StoreDataTo as ",$" followed by the number.
                if (formData.LimitSubmissions)
                {
                    if (formData.AllowedNumberOfSubmissions.HasValue == false)
                    {
                        throw new Exception("LimitSubmissions is set to true, but the NumberOfSubmissions Property has not been set.");
                    }
                }
                if (formData.LimitSubmissions)
                {
                    storedataTo = storedataTo + ",$" + formData.AllowedNumberOfSubmissions.ToString();
                }
                using (SqlConnection connection = new SqlConnection(this.RequestInformation.ConnectionString))
                {
                    using (SqlCommand command = connection.CreateCommand())
                    {
                        // Unlike cms_addnewform, this procedure takes no content id and names its
                        // id parameter @formid.
                        command.CommandText = "cms_updateformbyid";
                        command.Parameters.Add(SqlDbParameter.SqlInParameter("@formid", formData.Id, DbType.Int64, 8));
                        command.Parameters.Add(SqlDbParameter.SqlInParameter("@content_language", formData.LanguageId, DbType.Int32, 4));
                        command.Parameters.Add(SqlDbParameter.SqlInParameter("@form_title", formData.Title, DbType.String, 75));
                        command.Parameters.Add(SqlDbParameter.SqlInParameter("@form_description", formData.Description, DbType.String, 255));
                        command.Parameters.Add(SqlDbParameter.SqlInParameter("@mail_to", formData.MailTo, DbType.String, 255));
                        command.Parameters.Add(SqlDbParameter.SqlInParameter("@mail_from", formData.MailFrom, DbType.String, 75));
                        command.Parameters.Add(SqlDbParameter.SqlInParameter("@mail_cc", formData.MailCc, DbType.String, 255));
                        command.Parameters.Add(SqlDbParameter.SqlInParameter("@mail_subject", formData.MailSubject, DbType.String, 128));
                        command.Parameters.Add(SqlDbParameter.SqlInParameter("@mail_preamble", formData.MailPreamble, DbType.String, 128));
                        command.Parameters.Add(SqlDbParameter.SqlInParameter("@send_xml_packet", formData.SendXmlPacket, DbType.Int32, 4));
                        command.Parameters.Add(SqlDbParameter.SqlInParameter("@form_data", storedataTo, DbType.String));
                        command.Parameters.Add(SqlDbParameter.SqlInParameter("@autofill", formData.Autofill, DbType.Int32, 4));
                        command.Parameters.Add(SqlDbParameter.SqlInParameter("@email_message", formData.EmailMessage, DbType.String));

                        command.CommandType = CommandType.StoredProcedure;
                        connection.Open();
                        command.ExecuteNonQuery();
                    }
                }
            }
            catch
            {
                throw;
            }
            return formData;
        }

        #endregion Update

        #region Delete

        /// <summary>
        /// Remove specific id and languageid from db
        /// </summary>
        /// <param name="formId">id</param>
        /// <param name="langId">languageId</param>
        public void Delete(long formId, int langId)
        {
            try
            {
                using (SqlConnection connection = new SqlConnection(this.RequestInformation.ConnectionString))
                {
                    using (SqlCommand command = connection.CreateCommand())
                    {
                        command.CommandType = CommandType.StoredProcedure;
                        // Removes the form for one language; langId is an int here, while GetItem
                        // takes a long.
                        command.CommandText = "cms_delete_form_by_id";
                        command.Parameters.Add(SqlDbParameter.SqlInParameter("@form_id", formId, DbType.Int64, 8));
                        command.Parameters.Add(SqlDbParameter.SqlInParameter("@content_language", langId, DbType.Int32, 4));
                        connection.Open();
                        command.ExecuteNonQuery();
                    }
                }
            }
            catch
            {
                throw;
            }
        }

        #endregion Delete

        #region SubmitFormData

        /// <summary>
        /// Save FormSubmittedData to db
        /// </summary>
        /// <param name="submittedData">FormSubmittedData</param>
        public void SubmitFormData(FormSubmittedData submittedData)
        {
            using (SqlConnection connection = new SqlConnection(this.RequestInformation.ConnectionString))
            {
                using (SqlCommand command = connection.CreateCommand())
                {
                    // Allocates the submission id first: cms_getnexttableid returns the next id
                    // for form_data_tbl in the output parameter, with a batch size of one.
                    command.CommandText = "cms_getnexttableid";
                    command.CommandType = CommandType.StoredProcedure;
                    command.Parameters.Add(SqlDbParameter.SqlInParameter("tablename", View_SubmittedFormData, DbType.String, 30));
                    command.Parameters.Add(SqlDbParameter.SqlOutParameter("newvalue", 0, DbType.Int64, 8));
                    command.Parameters.Add(SqlDbParameter.SqlInParameter("batchsize", 1, DbType.Int32, 4)); // Used to specify the minimum range required.

                    connection.Open();
                    command.ExecuteNonQuery();

                    // A DBNull output becomes 0; whatever id results is written with every field
                    // row.
                    submittedData.FormDataID = Convert.IsDBNull(command.Parameters["newvalue"].Value) ? 0 : Convert.ToInt64(command.Parameters["newvalue"].Value);

                    connection.Close(); // Close to avoid using a second connection while using this one
                    // Clearing lets the same command, still set to StoredProcedure, be reused for
                    // cms_addformdata.
                    command.Parameters.Clear();

                    command.CommandText = SubmitFormDataProc; // Switch to sub procedure

                    // DataItems must not be null; with an empty array lastIndex is -1 and no field
                    // rows are written, though an id has still been allocated.
                    int lastIndex = submittedData.DataItems.Length - 1;
                    int dataItemSize;
                    string joinedFieldValues = "";
                    bool fieldValueIsCollection = true;

                    connection.Open(); // Reopen the connection

                    // Walks the fields from last to first, so rows are inserted in reverse of
                    // their order in DataItems.
                    for (int fieldIndex = lastIndex; fieldIndex >= 0; fieldIndex--)
                    {
                        // count the number of collection items and sum the string lengths
                        if (submittedData.DataItems[fieldIndex].DataValue is global::System.Collections.IEnumerable)
                        {
                            // cast the value to a string array:
                            var items = ((global::System.Collections.IEnumerable)submittedData.DataItems[fieldIndex].DataValue).Cast<object>().Select(x => x.ToString()).ToArray();

                            // Create a string builder so the items can be joined together.
                            int arraySize = items.Length;
                            // Items are concatenated without a separator: ["red", "blue"] becomes
                            // "redblue" with size 7. A string also implements IEnumerable, so a
                            // plain string value takes this branch and is rebuilt character by
                            // character into the same text, so "abc" stays "abc".
                            StringBuilder sb = new StringBuilder();
                            for (int index = 0; index < arraySize; index++)
                            {
                                sb.Append(items[index]);
                            }

                            joinedFieldValues = sb.ToString();
                            dataItemSize = sb.ToString().Length; // Size added to form_data table field.
                            fieldValueIsCollection = true;
                        }
                        else
                        {
                            // Only values that are not IEnumerable reach this branch, and the cast
                            // requires them to be strings.
                            dataItemSize = ((String)submittedData.DataItems[fieldIndex].DataValue).Length; // Size added to from_data table field.
                            fieldValueIsCollection = false;
                        }
                        // Parameters are added fresh for each field and cleared after execution,
                        // so every call carries exactly one field.
                        command.Parameters.Add(SqlDbParameter.SqlInParameter("@userid", submittedData.UserId, DbType.Int64, 8));
                        command.Parameters.Add(SqlDbParameter.SqlInParameter("@formdataid", submittedData.FormDataID, DbType.Int64, 8));
                        command.Parameters.Add(SqlDbParameter.SqlInParameter("@formid", submittedData.FormId, DbType.Int64, 8));
                        // The language comes from the current request, not from the submitted
                        // data.
                        command.Parameters.Add(SqlDbParameter.SqlInParameter("@languageid", RequestInformation.ContentLanguage, DbType.Int32, 4));
                        command.Parameters.Add(SqlDbParameter.SqlInParameter("@fieldname", submittedData.DataItems[fieldIndex].FieldName, DbType.String, 50));
                        if (fieldValueIsCollection)
                        {
                            // The parameter size equals the length of the joined text computed
                            // above.
                            command.Parameters.Add(SqlDbParameter.SqlInParameter("@fieldvalue", joinedFieldValues, DbType.String, dataItemSize));
                        }
                        else
                        {
                            command.Parameters.Add(SqlDbParameter.SqlInParameter("@fieldvalue", submittedData.DataItems[fieldIndex].DataValue, DbType.String, dataItemSize));
                        }
                        command.ExecuteNonQuery();
                        command.Parameters.Clear();
                    }
                    connection.Close();
                }
            }
        }

        #endregion SubmitFormData

        #endregion Implementation of IForm

        #region Private Methods

        #region Mapping

        /// <summary>
        /// Casts directly, so these four columns must be non-null and of exactly the cast types; a
        /// DBNull value throws InvalidCastException.
        /// </summary>
        private FormSubmittedData GetSubmittedFormDataFromReader(global::System.Data.Common.DbDataReader reader)
        {
            var formSubmittedData = new FormSubmittedData();
            formSubmittedData.Id = (long)reader["form_data_id"];
            formSubmittedData.DateSubmitted = (DateTime)reader["date_created"];
            formSubmittedData.FormId = (long)reader["form_id"];
            formSubmittedData.UserId = (long)reader["user_id"];

            return formSubmittedData;
        }
        /// <summary>
        /// Maps one row of the form list view; the EkFunctions readers convert each database value
        /// to the property's type.
        /// </summary>
        private FormData GetFormDataFromReader(global::System.Data.Common.DbDataReader reader)
        {
            var formData = new FormData();
            formData.DateCreated = EkFunctions.ReadDbDate(reader["date_created"]);
            formData.Autofill = EkFunctions.ReadDbBool(reader["autofill"]);
            formData.LanguageId = EkFunctions.ReadDbWholeNumber(reader["content_language"]);
            formData.LimitSubmissions = EkFunctions.ReadDbBool(reader["SubmissionsLimited"]);
            formData.AllowedNumberOfSubmissions = EkFunctions.ReadDbWholeNumber(reader["AllowedNumberOfSubmissions"]);
            formData.Id = EkFunctions.ReadDbLong(reader["form_id"]);
            formData.Title = EkFunctions.ReadDbString(reader["form_title"]);
            formData.MailCc = EkFunctions.ReadDbString(reader["mail_cc"]);
            formData.MailFrom = EkFunctions.ReadDbString(reader["mail_from"]);
            formData.MailSubject = EkFunctions.ReadDbString(reader["mail_subject"]);
            formData.MailTo = EkFunctions.ReadDbString(reader["mail_to"]);
            formData.FolderId = EkFunctions.ReadDbLong(reader["folder_id"]);
            formData.Status = EkFunctions.ReadDbString(reader["content_status"]);
            formData.Teaser = EkFunctions.ReadDbString(reader["content_teaser"]);
            formData.StoreDataTo = EkFunctions.ReadDbString(reader["form_data"]);
            return formData;
        }

        /// <summary>
        /// DBNull.ToString returns an empty string, so a null field value or name becomes "".
        /// </summary>
        private FormFieldDataItem GetFormDataItemFromReader(global::System.Data.Common.DbDataReader reader)
        {
            var formDataItem = new FormFieldDataItem();
            formDataItem.DataValue = reader["form_field_value"].ToString();
            formDataItem.FieldName = reader["form_field_name"].ToString();

            return formDataItem;
        }

        /// <summary>
        /// Translates submission criteria properties into column names for PopulateCommand;
        /// LanguageId is mapped for filtering even though GetSubmittedFormDataFromReader does not
        /// read that column.
        /// </summary>
        private Dictionary<FormSubmittedProperty, string> GetFormSubmittedColumnMap()
        {
            return new Dictionary<FormSubmittedProperty, string>
                       	{
                       		{FormSubmittedProperty.Id, "form_data_id"},
                       		{FormSubmittedProperty.DateSubmitted, "date_created"},
                       		{FormSubmittedProperty.FormId, "form_id"},
                       		{FormSubmittedProperty.UserId, "user_id"},
                       		{FormSubmittedProperty.LanguageId, "content_language"},
                       	};
        }

        /// <summary>
        /// Column names here match those read by GetFormDataFromReader; a criteria filter on
        /// FormProperty.LiveOnly applies to SubmissionsLimited, and one on NumberOfSubmissions
        /// applies to AllowedNumberOfSubmissions.
        /// </summary>
        private Dictionary<FormProperty, string> GetFormColumnMap()
        {
            return new Dictionary<FormProperty, string>
                       	{
                       		{FormProperty.Autofill, "autofill"},
                       		{
                       			FormProperty.NumberOfSubmissions,
                       			"AllowedNumberOfSubmissions"
                       		},
                       		{FormProperty.ContentStatus, "content_status"},
                       		{FormProperty.DateCreated, "date_created"},
                       		{FormProperty.FolderId, "folder_id"},
                       		{FormProperty.FormId, "form_id"},
                       		{FormProperty.LanguageId, "content_language"},
                       		{FormProperty.MailCC, "mail_cc"},
                       		{FormProperty.MailFrom, "mail_from"},
                       		{FormProperty.MailSubject, "mail_subject"},
                       		{FormProperty.MailTo, "mail_to"},
                       		{FormProperty.LiveOnly, "SubmissionsLimited"},
                       		{FormProperty.Title, "form_title"},
                       		{FormProperty.ContentTeaser, "content_teaser"},
                       		{FormProperty.StoreDataTo, "form_data"},
                       	};
        }

        /// <summary>
        /// String.Format inserts the page select at {0}; joining on both form_data_id and
        /// content_language keeps only field rows whose submission and language appear in that
        /// page. Because the select covers the whole join, reader["form_data_id"] returns the first
        /// column of that name.
        /// </summary>
        private string GetFormDataSql()
        {
            const string QUERY = @"select *
                    from form_data_tbl fd
                    INNER JOIN(
	                    {0}
                    )f on fd.form_data_id = f.form_data_id
                        and fd.content_language = f.content_language";

            return QUERY;
        }

        #endregion Mapping

        #endregion Private Methods
    }
}
