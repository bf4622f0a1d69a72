/*
 * Builds a localization report: a list of ReportingData rows read from the l10n_ReportView view,
 * optionally with metadata for each content item. GetReport first rewrites the caller's criteria
 * in place. It adds a language filter when none is given, turns a recursive folder filter into a
 * subquery and turns a numeric locale filter into a delimited match, then lets the criteria fill
 * and run the command. GetReportingDataFromReader turns each row into an object, using the map
 * from GetColumnMap. A second query on its own connection attaches metadata rows built by
 * GetMetaFromReader.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.Common;
using System.Data.SqlClient;
using System.Linq;
using System.Text;
using Jallavik.Cms;
using Jallavik.Cms.BusinessObjects.Localization;
using Jallavik.Cms.Common;
using Jallavik.Cms.Localization;

namespace Jallavik.Cms.DataIO
{
    /// <summary>
    /// Database access layer for CMSReportingData type.
    /// 
    /// ReportData object represent data related to items localization.
    /// 
    /// v8.5
    /// 
    /// Additional properties added for v8.7:
    /// 	Smartform,
    ///     Template
    /// </summary>
    internal class ReportingDal : BaseBusinessDal
    {
        #region Constants

        /// <summary>
        /// A constant string to use as a database view name.
        /// </summary>
        private const string VIEW_LocalizationReport = "l10n_ReportView";

        /// <summary>
        /// Content type value whose sub types above CONTENT_SUBTYPE_Max are reported as CONTENT_SUBTYPE_Asset.
        /// </summary>
        private const int CONTENT_TYPE_CatalogEntry = 3333;

        /// <summary>
        /// Highest content sub type value reported as it is for CONTENT_TYPE_CatalogEntry.
        /// </summary>
        private const int CONTENT_SUBTYPE_Max = 3;

        /// <summary>
        /// Content sub type value reported for the remaining sub types of CONTENT_TYPE_CatalogEntry.
        /// </summary>
        private const int CONTENT_SUBTYPE_Asset = -1;

        #endregion Constants

        #region Constructors

        /// <summary>
        /// Initializes a new instance of the ReportingDal class.
        /// </summary>
        /// 
        /// <param name="requestInformation">An object that provides access to configuration information for the request.</param>
        public ReportingDal(EkRequestInformation requestInformation)
            : base(requestInformation)
        {
        }

        #endregion Constructors

        #region Public Methods

        #region GetReport

        /// <summary>
        /// Method to get a list of localization reporting data.
        /// </summary>
        /// 
        /// <param name="criteria">A ReportingCriteria type containing the filters to use in the query.</param>
        /// 
        /// <returns>A list of ReportingData objects.</returns>
        public List<ReportingData> GetReport(ReportingCriteria criteria)
        {
            // id and language hold values taken from the criteria filters; language stays 0 unless
            // a filter or the request supplies one, and it later limits the metadata query.
            long id = 0;
            int language = 0;
            // ids collects the content id of each report row in read order, and it becomes the
            // delimited list for the metadata query.
            List<long> ids = new List<long>();
            List<ReportingData> report = new List<ReportingData>();
            Dictionary<ReportingProperty, string> reportColumnMap = GetColumnMap();

			CriteriaFilter<ReportingProperty> filter = criteria.FindFieldFilter(ReportingProperty.LanguageId);
			// With no language filter, a new required filter group replaces whatever
			// RequiredFilterGroup the criteria held. The language comes from the request:
			// ContentLanguage 0 falls back to DefaultContentLanguage, -1 leaves language at 0, and
			// any other value is used as is, so ContentLanguage 2 adds LanguageId = 2.
			if (filter == null)
			{
				criteria.RequiredFilterGroup = new CriteriaFilterGroup<ReportingProperty>();
				
				if (RequestInformation.ContentLanguage == 0)
				{
					language = RequestInformation.DefaultContentLanguage;
				}
				else if (RequestInformation.ContentLanguage != -1)
				{
					language = RequestInformation.ContentLanguage;
				}
				
				criteria.RequiredFilterGroup.AddFilter(ReportingProperty.LanguageId, CriteriaFilterOperator.EqualTo, language);
			}
			else
			{
				// An existing language filter is left as given; its value is only read here, with
				// 0 passed as the fallback, so the metadata query can use it.
				language = EkFunctions.ReadIntegerValue(filter.Value, 0);
			}

            // A recursive request turns the folder filter into an In test against a set of folder
            // ids. The criteria object is changed in place, so the caller sees the altered filter
            // after the call.
            if (criteria.FolderRecursive)
            {
                filter = criteria.FindFieldFilter(ReportingProperty.FolderId);

                if (filter != null)
                {
                    id = EkFunctions.ReadDbLong(filter.Value);

                    filter.Operator = CriteriaFilterOperator.In;
                    
                    // The operator is set to In before this check, even on a filter that is then
                    // removed. Folder 0 removes the filter, so no folder limit applies. Any other
                    // id becomes a subquery for folders whose FolderIdPath contains '/id/' or
                    // starts with 'id/', so for id 12 both '0/12/40/' and '12/40/' match.
                    if (id == 0)
                    {
                        criteria.Filters.Remove(filter);
                    }
                    else { 
                        filter.Value = string.Format("select folder_id from content_folder_tbl where (charindex('/{0}/', FolderIdPath) > 0 or charindex('{0}/', FolderIdPath) = 1)", id);
                    }
                }
            }

			filter = criteria.FindFieldFilter(ReportingProperty.Locale);

			// A numeric value such as 7 is rewritten to a Contains test on ',7,', which matches
			// the id only as a whole comma-delimited entry and not inside 17 or 70; a value that
			// does not parse as an integer is left untouched.
			if (filter != null)
			{
				int v = 0;

				if (int.TryParse(filter.Value.ToString(), out v))
				{
					filter.Operator = CriteriaFilterOperator.Contains;
	                filter.Value = string.Format(",{0},", v);
				}
			}

			try
			{
				using (SqlConnection connection = new SqlConnection(RequestInformation.ConnectionString))
				{
					using (SqlCommand command = connection.CreateCommand())
					{
						// The criteria populate the command from the column map and the view name;
						// the loop below expects that command to return the report rows first and
						// a count second.
						criteria.PopulateCommand(command, reportColumnMap, VIEW_LocalizationReport);

						connection.Open();

						// CloseConnection makes the connection close when the reader is disposed.
						using (DbDataReader reader = command.ExecuteReader(CommandBehavior.CloseConnection))
						{
							while (reader.Read())
							{
								report.Add(this.GetReportingDataFromReader(reader, reportColumnMap));
								// The id is taken from the row just added, which keeps ids in the
								// same order as report.
								ids.Add(report[report.Count - 1].ContentId);
							}

							// After the rows, the next result set supplies one value whose first
							// column becomes TotalRecords; if that set is missing or empty,
							// GetInt32 throws and the catch below handles it.
							reader.NextResult();
							reader.Read();

							criteria.PagingInfo.TotalRecords = reader.GetInt32(0);
						}
					}
				}

				// get meta data
				if (criteria.GetMetadata && ids.Count > 0)
				{
					// Metadata is fetched with a separate query on a new connection, and only when
					// the criteria ask for it and at least one row was read.
					using (SqlConnection connection = new SqlConnection(RequestInformation.ConnectionString))
					{
						using (SqlCommand command = connection.CreateCommand())
						{
							StringBuilder condition = new StringBuilder();
						    // CHARINDEX looks for ',id,' inside the comma-wrapped id list, so each
						    // content id matches only as a whole entry: with ids 5 and 12 the list
						    // is ',5,12,', which finds 5 and 12 but not 1 or 2. Only metadata in
						    // the report's language is returned.
						    command.CommandText = @"SELECT cm.meta_value, cm.active, cm.meta_type_id AS mt_type_id, cm.content_id AS cm_content_id,
                                mt.meta_case_sensitive, mt.meta_default, mt.meta_editable, mt.meta_display, mt.meta_remove_dups, mt.meta_allow_search, mt.meta_separator, mt.meta_tag_type, mt.meta_name_title, mt.meta_type_id AS cm_type_id, mt.meta_name, mt.meta_language, mt.meta_selectabletext, mt.selectable_only, mt.allow_multi, mt.object_type
                                from content_meta_tbl cm
                                INNER JOIN metadata_type mt ON cm.meta_type_id = mt.meta_type_id
                                WHERE CHARINDEX(',' + CAST(cm.content_id AS NVARCHAR(20)) + ',', @contentidlist) > 0 AND cm.content_language = @language";
						    
						    command.CommandType = CommandType.Text;
							command.Parameters.Clear();
							command.Parameters.Add(SqlDbParameter.SqlInParameter("language", language, DbType.Int32, 4));

							string list = "," + string.Join(",", ids.ConvertAll<string>(x => x.ToString()).ToArray()) + ",";

							// The parameter size is the list's own length, so the whole list
							// reaches the query however many ids it holds.
							command.Parameters.Add(SqlDbParameter.SqlInParameter("contentidlist", list, DbType.String, list.Length));

							command.CommandText = string.Format(command.CommandText, condition.ToString());

							connection.Open();

							using (DbDataReader reader = command.ExecuteReader(CommandBehavior.CloseConnection))
							{
								while (reader.Read())
								{
									long contentId = EkFunctions.ReadDbLong(reader["cm_content_id"]);
									// The query list holds only ids taken from report, so each
									// returned content id has an entry there; if two entries share
									// an id, only the first one gets the metadata.
									report.First(c => c.ContentId == contentId).Metadata.Add(GetMetaFromReader(reader));
								}
							}
						}
					}
				}
			}
			catch (Exception e)
			{
				// Any failure in either query or in reading rows, including an unparsable status
				// in GetReportingDataFromReader, is wrapped in an ApplicationException with the
				// Reporting_ErrorRetrieving message and handed to EkException.ThrowException.
				EkException.ThrowException(new System.ApplicationException("Reporting_ErrorRetrieving", e));
			}

			return report;
        }

        #endregion GetReport

        #endregion Public Methods

        #region Private Methods

        /// <summary>
        /// Method to read an ReportingData obj from a provided data reader.
        /// </summary>
        /// 
        /// <param name="reader">A data reader with data.</param>
        /// <param name="columnMap">A dictionary of available columns.</param>
        /// 
        /// <returns>An ReportingData object.</returns>
        private ReportingData GetReportingDataFromReader(DbDataReader reader, Dictionary<ReportingProperty, string> columnMap)
        {
            // Columns are read by fixed names, except LanguageId, which goes through the column
            // map; renaming that entry in GetColumnMap changes what is read here, while renaming
            // the other entries does not.
            ReportingData data = new ReportingData();

            data.AuthorFirstName = EkFunctions.ReadDbString(reader["AuthorFirstName"]);
            data.AuthorLastName = EkFunctions.ReadDbString(reader["AuthorLastName"]);
            data.AuthorDisplayName = EkFunctions.ReadDbString(reader["AuthorDisplayName"]);
            data.AuthorId = EkFunctions.ReadDbLong(reader["AuthorId"]);
			data.ContentId = EkFunctions.ReadDbLong(reader["ContentId"]);
            data.LanguageId = EkFunctions.ReadIntegerValue(reader[columnMap[ReportingProperty.LanguageId]], 0);
			// TranslationStatus is read twice: here as a number narrowed to a byte, and again
			// below as text parsed into ContentLocalizationState.
			data.TranslationStatus = (byte) EkFunctions.ReadDbLong(reader["TranslationStatus"]);
            data.ContentType = (EkEnumeration.CMSContentType) EkFunctions.ReadDbLong(reader["ContentType"]);

			int mySubType = EkFunctions.ReadIntegerValue(reader["ContentSubType"], 0);

			// Catalog entries with a sub type above 3 are all reported as -1, so sub type 5
			// becomes -1 while sub type 2 stays 2; other content types keep their sub type
			// unchanged.
			if (((int)data.ContentType == CONTENT_TYPE_CatalogEntry) && (mySubType > CONTENT_SUBTYPE_Max))
			{
				data.ContentSubType = (EkEnumeration.CMSContentSubtype)CONTENT_SUBTYPE_Asset;
			}
			else
			{
				data.ContentSubType = (EkEnumeration.CMSContentSubtype)mySubType;
			}

			data.DateCreated = EkFunctions.ReadDbDate(reader["DateCreated"]);
            
            // A year of 1900 or earlier is treated as unset and replaced with DateTime.MinValue.
            if (data.DateCreated.Year <= 1900)
            {
                data.DateCreated = DateTime.MinValue;
            }

            data.LastModified = EkFunctions.ReadDbDate(reader["LastModified"]);
            data.FolderId = EkFunctions.ReadDbLong(reader["FolderId"]);
            data.FolderPath = EkFunctions.ReadDbString(reader["FolderPath"]);
			
            string locale = EkFunctions.ReadDbString(reader["Locale"]);
			
            // Only parts that read as a positive integer are kept, so '3,0,7' yields [3, 7]; an
            // empty or null column leaves Locale at its ReportingData default.
            if (!string.IsNullOrEmpty(locale))
            {
				List<int> intList = new List<int>();

				foreach (string id in locale.Split(','))
				{
					int locId = EkFunctions.ReadIntegerValue(id, 0);
					
					if (locId > 0)
					{
						intList.Add(locId);
					}
				}

                data.Locale = intList;
            }

            // Enum.Parse accepts a member name or a numeric string and throws on an empty string
            // or an unrecognised name, which ends the whole GetReport call through its catch.
            data.ContentLocalizationState = (LocalizationState)Enum.Parse(typeof(LocalizationState), EkFunctions.ReadDbString(reader["TranslationStatus"]));
            data.ContentStatus = EkFunctions.ReadDbString(reader["ContentStatus"]);
            data.Title = EkFunctions.ReadDbString(reader["Title"]);

            data.SmartformId = EkFunctions.ReadDbLong(reader["SmartformId"]);
            data.SmartformTitle = EkFunctions.ReadDbString(reader["SmartformTitle"]);

            data.TemplateFileName = EkFunctions.ReadDbString(reader["TemplateFileName"]);
			data.TemplateId = EkFunctions.ReadDbLong(reader["TemplateId"]);
			data.TemplateIsPageBuilder = EkFunctions.ReadDbBool(reader["TemplateIsPageBuilder"]);
			// Template type and sub type are cast to byte before the enum cast, so only the low 8
			// bits of the stored number are kept.
			data.TemplateSubType = (EkEnumeration.TemplateSubType)(byte)EkFunctions.ReadDbLong(reader["TemplateSubType"]);
			data.TemplateType = (EkEnumeration.TemplateType)(byte)EkFunctions.ReadDbLong(reader["TemplateType"]);

			// for Asset_version column
			data.AssetVersion = EkFunctions.ReadDbString(reader["AssetVersion"]);
            return data;
        }

        /// <summary>
        /// Method to get a mapping of column names in the database to
        /// the corresponding ReportingData objects properties.
        /// </summary>
        /// 
        /// <returns>A mapping of database column names to ReportingData objects properties.</returns>
        private Dictionary<ReportingProperty, string> GetColumnMap()
        {
            // Maps each ReportingProperty to a column of the view; GetReport hands it to
            // PopulateCommand and to GetReportingDataFromReader, which uses only the LanguageId
            // entry.
            Dictionary<ReportingProperty, string> map = new Dictionary<ReportingProperty, string>()
            {
                { ReportingProperty.AuthorFirstName, "AuthorFirstName" },
                { ReportingProperty.AuthorLastName, "AuthorLastName" },
                { ReportingProperty.AuthorDisplayName, "AuthorDisplayName" },
                { ReportingProperty.AuthorId, "AuthorId" },
                { ReportingProperty.ContentId, "ContentId" },
                { ReportingProperty.ContentType, "ContentType" },
                { ReportingProperty.ContentSubType, "ContentSubType" },
                { ReportingProperty.ContentLocalizationState, "LocalizationState" },
                { ReportingProperty.ContentStatus, "ContentStatus" },
                { ReportingProperty.FolderId, "FolderId" },
                { ReportingProperty.FolderPath, "FolderPath" },
                { ReportingProperty.DateCreated, "DateCreated" },
                { ReportingProperty.TranslationStatus, "TranslationStatus" },
                { ReportingProperty.LastModified, "LastModified" },
                { ReportingProperty.LanguageId, "LanguageId" },
                { ReportingProperty.Locale, "Locale" },
                { ReportingProperty.Title, "Title" },
                { ReportingProperty.AssetVersion, "AssetVersion" },
                { ReportingProperty.SmartformId, "SmartformId" },
                { ReportingProperty.SmartformTitle, "SmartformTitle" },
                { ReportingProperty.TemplateId, "TemplateId" },
                { ReportingProperty.TemplateFileName, "TemplateFileName" },
                { ReportingProperty.TemplateType, "TemplateType" },
                { ReportingProperty.TemplateSubType, "TemplateSubType" },
                { ReportingProperty.TemplateIsPageBuilder, "TemplateIsPageBuilder" }
            };

            return map;
        }

		/// <summary>
		/// Method to read an Meta obj from a provided data reader.
		/// </summary>
		/// 
		/// <param name="reader">A data reader with data.</param>
		/// 
		/// <returns>A ContentMetaData object.</returns>
		private ContentMetaData GetMetaFromReader(DbDataReader reader)
		{
			// Reads the column names and aliases of the metadata query in GetReport, so renaming
			// one there means renaming it here; Id comes from the cm_type_id alias, and Required
			// is always false.
			ContentMetaData data = new ContentMetaData()
			{
				CaseSensitive = EkFunctions.ReadDbBool(reader["meta_case_sensitive"], true),
				DefaultValue = EkFunctions.ReadDbString(reader["meta_default"]),
				IsEditable = EkFunctions.ReadDbBool(reader["meta_editable"], 0, true),
				IsDisplayable = EkFunctions.ReadDbBool(reader["meta_display"], 0, true),
				RemoveDuplicate = EkFunctions.ReadDbBool(reader["meta_remove_dups"], 0, true),
				Required = false,
				IsSearchAllowed = EkFunctions.ReadDbBool(reader["meta_allow_search"], 0, true),
				Separator = EkFunctions.ReadDbString(reader["meta_separator"]),
				TagType = EkFunctions.ReadIntegerValue(reader["meta_tag_type"], 0),
				Text = EkFunctions.ReadDbString(reader["meta_value"]),
				Title = EkFunctions.ReadDbString(reader["meta_name_title"]),
				Id = EkFunctions.ReadDbLong(reader["cm_type_id"], 0),
				Name = EkFunctions.ReadDbString(reader["meta_name"]),
				Language = EkFunctions.ReadDbWholeNumber(reader["meta_language"], 0),
				SelectableText = EkFunctions.ReadDbString(reader["meta_selectabletext"]),
				IsSelectableOnly = EkFunctions.ReadDbBool(reader["selectable_only"], 0, true),
				AllowMultiple = EkFunctions.ReadDbBool(reader["allow_multi"], 0, true)
			};
			return data;
		}

        #endregion Private Methods
    }
}
