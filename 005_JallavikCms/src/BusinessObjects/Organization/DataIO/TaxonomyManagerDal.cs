/*
 * Reads and writes taxonomy records in SQL Server. Add, Update and Delete each open their own
 * connection, bind parameters taken from a TaxonomyData (or an id) and from RequestInformation,
 * and run one stored procedure. Add may then call UpdateTaxonomyConfig to give a new root content
 * taxonomy its starting configuration. The two GetList overloads add a language filter when the
 * caller supplied none, let the criteria object build the query against a view using a
 * property-to-column map, turn each row into a TaxonomyData with GetTaxonomyDataFromReader, and
 * read the total record count from a second result set.
 */
#region Using Directives

using System;
using System.Collections.Generic;
using System.Data;
using System.Data.Common;
using System.Data.SqlClient;
using Jallavik.Cms;
using Jallavik.Cms.Common;
using Jallavik.Cms.Organization;
using Jallavik.Cms.DataIO;

#endregion Using Directives

namespace Jallavik.Cms.BusinessObjects.Organization.DataIO
{
    /// <summary>
    /// Data access layer for the taxonomy manager.
    /// </summary>
    internal class TaxonomyManagerDal : BaseBusinessDal
    {
        #region Init

        /// <summary>
        /// Private constructor that passes null to the base, so code outside the class has to use
        /// the public constructor that supplies request information.
        /// </summary>
        private TaxonomyManagerDal()
            : base(null)
        {
        }

        /// <summary>
        /// Initializes a new instance of the TaxonomyManagerDal class.
        /// </summary>
        /// <param name="requestInformation"></param>
        public TaxonomyManagerDal(EkRequestInformation requestInformation)
            : base(requestInformation)
        {
        }

        #endregion Init

        #region Methods

        /// <summary>
        /// Creates a taxonomy through cms_createtaxonomy and returns the new id, which is also
        /// written back into taxonomyData.Id. For example, with ContentLanguage 0 and
        /// DefaultContentLanguage 2, a content taxonomy is stored under language 2 and any other
        /// type under language 0.
        /// </summary>
        public long Add(TaxonomyData taxonomyData)
        {
            // The -1 is never used, because one of the two branches below always replaces it
            // before anything reads it.
            int languageId = -1;

            try
            {
                if (this.RequestInformation.ContentLanguage > 0)
                {
                    languageId = this.RequestInformation.ContentLanguage;
                }
                else
                {
                    languageId = this.RequestInformation.DefaultContentLanguage;
                }

                // Only content taxonomies are tied to a language; every other type is stored with
                // language 0, whatever the request says.
                if (taxonomyData.TaxonomyType != EkEnumeration.TaxonomyType.Content)
                {
                    languageId = 0;
                }
                // Trimming comes before binding, because the parameter size below is taken from
                // the trimmed length. A null Name or Description throws a NullReferenceException
                // here or at the Description parameter, before any database work.
                taxonomyData.Name = taxonomyData.Name.Trim();
				using (SqlConnection conn = new SqlConnection(this.RequestInformation.ConnectionString))
				{
					using (SqlCommand command = conn.CreateCommand())
					{
						// Command text
						// (name, desc, parentId, languageId, type, userId)
						command.CommandType = CommandType.StoredProcedure;
						command.CommandText = "cms_createtaxonomy";
						// The size is the trimmed name length, so "  News " is sent as "News" with
						// size 4.
						command.Parameters.Add(SqlDbParameter.SqlInParameter("dirname",
							taxonomyData.Name, DbType.String, taxonomyData.Name.Length));
						command.Parameters.Add(SqlDbParameter.SqlInParameter("dirdesc",
							taxonomyData.Description, DbType.String, taxonomyData.Description.Length));
						command.Parameters.Add(SqlDbParameter.SqlInParameter("dirparentid",
							taxonomyData.ParentId, DbType.Int64, 8));
						command.Parameters.Add(SqlDbParameter.SqlInParameter("languageid",
							languageId, DbType.Int32, 4));
						command.Parameters.Add(SqlDbParameter.SqlInParameter("dirtype",
							taxonomyData.TaxonomyType, DbType.Int32, 4));
						command.Parameters.Add(SqlDbParameter.SqlInParameter("inherittemplate",
							taxonomyData.TemplateInherited, DbType.Boolean, 1));
						command.Parameters.Add(SqlDbParameter.SqlInParameter("templateid",
							taxonomyData.TemplateId, DbType.Int64, 8));
						command.Parameters.Add(SqlDbParameter.SqlInParameter("communityfolder", 
							taxonomyData.FolderId, DbType.Int64, 8));
						command.Parameters.Add(SqlDbParameter.SqlInParameter("userid",
							this.RequestInformation.UserId, DbType.Int64, 8));
						command.Parameters.Add(SqlDbParameter.SqlInParameter("imageurl",
							taxonomyData.Image, DbType.String, 0));
						command.Parameters.Add(SqlDbParameter.SqlInParameter("categoryurl",
							taxonomyData.CategoryUrl, DbType.String, 0));
						// The web server's host name from Dns.GetHostName is sent as siteAddress;
						// Update and Delete send it as well.
						command.Parameters.Add(SqlDbParameter.SqlInParameter("siteAddress",
							System.Net.Dns.GetHostName(), DbType.String, 1000));
						command.Parameters.Add(SqlDbParameter.SqlInParameter("visible",
							taxonomyData.Visible, DbType.Boolean, 1));
						// In/out parameter: the current Id goes in and the id assigned by the
						// procedure comes back out.
						command.Parameters.Add(SqlDbParameter.SqlInOutParameter("dirid",
							taxonomyData.Id, DbType.Int64, 8));

						// Let's go...
						conn.Open();
						command.ExecuteNonQuery();
						// The unboxing cast needs the procedure to set dirid to a bigint. A DBNull
						// or any other type would throw InvalidCastException after the row has
						// been created.
						taxonomyData.Id = (long)command.Parameters["dirid"].Value;
					}
				}
                // Only a root (ParentId 0) content taxonomy gets the starting configuration "0".
                // The call opens its own connection after this one has closed, so the create and
                // the config write are not in one transaction.
                if (taxonomyData.TaxonomyType == EkEnumeration.TaxonomyType.Content
                    && taxonomyData.ParentId == 0
                    )
                {
                    this.UpdateTaxonomyConfig(taxonomyData.Id, languageId, "0");
                }
            }
            catch
            {
                // Rethrows the same exception with its stack trace; nothing is logged here, unlike
                // Delete.
                throw;
            }
            return taxonomyData.Id;
        }

        /// <summary>
        /// Updates an existing taxonomy through cms_updatetaxonomy, keyed by taxonomyData.Id. The
        /// language is picked in this order: the taxonomy's own LanguageId if positive, then
        /// ContentLanguage if positive, then DefaultContentLanguage. Non-content types are forced
        /// to 0 afterwards, as in Add.
        /// </summary>
        public void Update(TaxonomyData taxonomyData)
        {
            int languageId = -1;

            try
            {
                // Unlike Add, a language already set on the object wins. With LanguageId 3 and
                // ContentLanguage 2, a content taxonomy is updated in language 3.
                if (taxonomyData.LanguageId > 0)
                {
                    languageId = taxonomyData.LanguageId;
                }
                else
                {
                    if (this.RequestInformation.ContentLanguage > 0)
                    {
                        languageId = this.RequestInformation.ContentLanguage;
                    }
                    else
                    {
                        languageId = this.RequestInformation.DefaultContentLanguage;
                    }
                }

                if (taxonomyData.TaxonomyType != EkEnumeration.TaxonomyType.Content)
                {
                    languageId = 0;
                }
                // Same rule as in Add: trim first so the name parameter size matches, and null
                // Name or Description throws.
                taxonomyData.Name = taxonomyData.Name.Trim();
                using (SqlConnection conn = new SqlConnection(this.RequestInformation.ConnectionString))
				{
					using (SqlCommand command = conn.CreateCommand())
					{
						// Command text
						// (taxonomyId, taxonomyLanguageId, taxonomyName, taxonomyDesc, taxonomyParentId, inherittemplate, templateid)
						command.CommandType = CommandType.StoredProcedure;
						// Unlike Add, no folder id, user id or output id is sent, and the object
						// is not changed after the call.
						command.CommandText = "cms_updatetaxonomy";
						command.Parameters.Add(SqlDbParameter.SqlInParameter("taxonomyid",
							taxonomyData.Id, DbType.Int64, 8));
						command.Parameters.Add(SqlDbParameter.SqlInParameter("taxonomylanguageid",
							languageId, DbType.Int32, 4));
						command.Parameters.Add(SqlDbParameter.SqlInParameter("taxonomyname",
							taxonomyData.Name, DbType.String, taxonomyData.Name.Length));
						command.Parameters.Add(SqlDbParameter.SqlInParameter("taxonomytype",
							taxonomyData.TaxonomyType, DbType.Int32, 4));
						command.Parameters.Add(SqlDbParameter.SqlInParameter("taxonomydescription",
							taxonomyData.Description, DbType.String, taxonomyData.Description.Length));
						command.Parameters.Add(SqlDbParameter.SqlInParameter("taxonomyparentid",
							taxonomyData.ParentId, DbType.Int64, 8));
						command.Parameters.Add(SqlDbParameter.SqlInParameter("inherittemplate",
							taxonomyData.TemplateInherited, DbType.Boolean, 1));
						command.Parameters.Add(SqlDbParameter.SqlInParameter("templateid",
							taxonomyData.TemplateId, DbType.Int64, 8));
						command.Parameters.Add(SqlDbParameter.SqlInParameter("imageurl",
							taxonomyData.Image, DbType.String, 0));
						command.Parameters.Add(SqlDbParameter.SqlInParameter("categoryurl",
							taxonomyData.CategoryUrl, DbType.String, 0));
						command.Parameters.Add(SqlDbParameter.SqlInParameter("siteAddress",
							System.Net.Dns.GetHostName(), DbType.String, 1000));
						command.Parameters.Add(SqlDbParameter.SqlInParameter("visible",
							taxonomyData.Visible, DbType.Boolean, 1));
						
						// Let's go...
						conn.Open();
						command.ExecuteNonQuery();
					}
                }
            }
            catch
            {
                throw;
            }
        }

        /// <summary>
        /// Passes ContentLanguage exactly as it is, with no fall back to the default language. A
        /// request language of 0 or -1 therefore reaches cms_deletetaxonomy unchanged.
        /// </summary>
        public void Delete(long id)
        {
            Delete(id, this.RequestInformation.ContentLanguage);
        }

        /// <summary>
        /// Deletes one language of a taxonomy through cms_deletetaxonomy. This is the only write
        /// method here that logs a failure before rethrowing it.
        /// </summary>
        public void Delete(long id, int LanguageId)
        {
            try
            {
				using (SqlConnection conn = new SqlConnection(this.RequestInformation.ConnectionString))
				{
					using (SqlCommand command = conn.CreateCommand())
					{
						// Command text
						// (taxonomyId int, taxonomyLanguageId int)
						command.CommandType = CommandType.StoredProcedure;
						command.CommandText = "cms_deletetaxonomy";
						command.Parameters.Add(SqlDbParameter.SqlInParameter("taxonomyid", id,
							DbType.Int64, 8)); ;
						command.Parameters.Add(SqlDbParameter.SqlInParameter("taxonomylanguageid",
							LanguageId, DbType.Int32, 4));
						command.Parameters.Add(SqlDbParameter.SqlInParameter("siteAddress",
							System.Net.Dns.GetHostName(), DbType.String, 1000));
						// Let's go...
						conn.Open();
						command.ExecuteNonQuery();
					}
				}
            }
            catch (Exception ex)
            {
                // Logged here so the failure is recorded even if the caller catches and swallows
                // the rethrown exception.
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Updates the taxonomy's configuration for a given language.
        /// </summary>
        /// <param name="taxonomyId">Id of the taxonomy to relate the configuration to.</param>
        /// <param name="languageId">Id of language for which the configuration is to be created
        /// or updated.</param>
        /// <param name="configList">The configuration list to save.</param>
        public void UpdateTaxonomyConfig(long taxonomyId, int languageId, string configList)
        {
            // find specific language if param not specificed
            if (languageId <= 0)
            {
                // A languageId of 0 or less is resolved the same way Add resolves it:
                // ContentLanguage if positive, otherwise DefaultContentLanguage.
                if (this.RequestInformation.ContentLanguage > 0)
                {
                    languageId = this.RequestInformation.ContentLanguage;
                }
                else
                {
                    languageId = this.RequestInformation.DefaultContentLanguage;
                }
            }

            // save set value, based on language id
            using (SqlConnection conn = new SqlConnection(this.RequestInformation.ConnectionString))
            {
                using (SqlCommand command = conn.CreateCommand())
                {
                    // Command text
                    command.CommandType = CommandType.StoredProcedure;
                    command.CommandText = "cms_updatetaxonomyconfig";

                    // Add parameters
                    command.Parameters.Add(SqlDbParameter.SqlInParameter("taxonomyid", taxonomyId,
                        DbType.Int64, 8));
                    command.Parameters.Add(SqlDbParameter.SqlInParameter("languageid", languageId,
                        DbType.Int32, 4));
                    // The size is taken from configList.Length, so a null configList throws before
                    // the connection is opened.
                    command.Parameters.Add(SqlDbParameter.SqlInParameter("configlist", configList,
                        DbType.String, configList.Length));

                    // Let's go...
                    conn.Open();
                    command.ExecuteNonQuery();
                }
            } // using(SqlConnection...

            return;
        }

        /// <summary>
        /// Gets a list of TaxonomyData based on the taxonomy criteria
        /// </summary>
        /// <param name="criteria" type="Jallavik.Cms.Organization.TaxonomyCriteria">Criteria used to filter the resultset.</param>
        /// <returns>A List of TaxonomyData objects.</returns>
        public List<TaxonomyData> GetList(TaxonomyCriteria criteria)
        {
            // Queries taxonomies with the caller's criteria. The criteria object is changed as a
            // side effect: its RequiredFilterGroup may be replaced, and PagingInfo.TotalRecords is
            // always set on success.
            List<TaxonomyData> taxonomyDataList = new List<TaxonomyData>();
            // A fresh map is built on every call, so the recursive remapping below never carries
            // over into later queries.
            Dictionary<TaxonomyProperty, string> columnMap = this.GetColumnMap();

            string viewName = View_TaxonomyList;

            //plug in our recursive table
            if (criteria.ReturnRecursiveChildren)
            {
                // ReturnRecursiveChildren only has an effect together with a parent-id filter;
                // without one, the flat view and the normal mapping are used.
                Jallavik.Cms.Common.CriteriaFilter<TaxonomyProperty> taxonomyParentFilter = criteria.FindFieldFilter(TaxonomyProperty.TaxonomyParentId);
                if (taxonomyParentFilter != null)
                {
                    // In the recursive view, a parent filter matches on parent_taxonomy_id, and
                    // RecursiveParentId is mapped to the column the flat view uses for the direct
                    // parent. Dictionary.Add is safe here only because the fresh map has no
                    // RecursiveParentId key.
                    viewName = View_TaxonomyRecursiveList;
                    columnMap[TaxonomyProperty.TaxonomyParentId] = "parent_taxonomy_id";
                    columnMap.Add(TaxonomyProperty.RecursiveParentId, "taxonomy_parent_id");
                }
            }

            // add language filter if not supplied
            if (criteria.FindFieldFilter(TaxonomyProperty.TaxonomyLanguage) == null)
            {
                // Assigning a new group drops any RequiredFilterGroup the caller had already set
                // on the criteria.
                criteria.RequiredFilterGroup = new CriteriaFilterGroup<TaxonomyProperty>();

                // A ContentLanguage of 0 filters on the default language, -1 adds no language
                // filter so every language is returned, and any other value filters on that
                // language. For example, ContentLanguage 2 gives taxonomy_language_id = 2.
                if (this.RequestInformation.ContentLanguage == 0)
                {
                    criteria.RequiredFilterGroup.AddFilter(TaxonomyProperty.TaxonomyLanguage, CriteriaFilterOperator.EqualTo, this.RequestInformation.DefaultContentLanguage);
                }
                else if (this.RequestInformation.ContentLanguage != -1)
                {
                    criteria.RequiredFilterGroup.AddFilter(TaxonomyProperty.TaxonomyLanguage, CriteriaFilterOperator.EqualTo, this.RequestInformation.ContentLanguage);
                }
            }

            try
            {
				using (SqlConnection sqlConnection = new SqlConnection(this.RequestInformation.ConnectionString))
				{
					using (SqlCommand sqlCommand = sqlConnection.CreateCommand())
					{
						// The criteria object writes the command text and parameters itself, using
						// the map to turn each property into a column of the chosen view.
						criteria.PopulateCommand(sqlCommand, columnMap, viewName);

						// execute the reader
						sqlConnection.Open();
						// CloseConnection makes disposing the reader close the connection too; the
						// outer using would also close it.
						using (DbDataReader reader = sqlCommand.ExecuteReader(CommandBehavior.CloseConnection))
						{
							// collect the results
							while (reader.Read())
							{
								//gets all the info from the datareeader object and places it into an object
								taxonomyDataList.Add(this.GetTaxonomyDataFromReader(reader));
							}

							// get the total records result set
							reader.NextResult();
							reader.Read();
							// GetInt32(0) needs the second result set to contain a row whose first
							// column is an int count. The value is written into the caller's
							// PagingInfo, not returned.
							criteria.PagingInfo.TotalRecords = reader.GetInt32(0);
						}
					}
				}
            }
            catch
            {
                throw;
            }
            return taxonomyDataList;
        }

        /// <summary>
        /// Same flow as the other overload, but it uses the custom-property view and map and does
        /// no recursive handling. Rows still go through GetTaxonomyDataFromReader, so only taxonomy
        /// columns are copied into the results; custom-property values such as PropertyValue are
        /// not.
        /// </summary>
        public List<TaxonomyData> GetList(Jallavik.Cms.Organization.TaxonomyCustomPropertyCriteria criteria)
        {
            List<TaxonomyData> taxonomyDataList = new List<TaxonomyData>();
            Dictionary<TaxonomyCustomProperty, string> columnMap = this.GetCustomColumnMap();

            string viewName = View_TaxonomyCustomPropertyListView;

            // add language filter if not supplied
            if (criteria.FindFieldFilter(TaxonomyCustomProperty.LanguageId) == null)
            {
                // Replaces any existing required group, just as the other overload does. The same
                // language rule applies: 0 means the default language, -1 means no filter,
                // anything else is used as given.
                criteria.RequiredFilterGroup = new CriteriaFilterGroup<TaxonomyCustomProperty>();

                if (this.RequestInformation.ContentLanguage == 0)
                {
                    criteria.RequiredFilterGroup.AddFilter(TaxonomyCustomProperty.LanguageId, CriteriaFilterOperator.EqualTo, this.RequestInformation.DefaultContentLanguage);
                }
                else if (this.RequestInformation.ContentLanguage != -1)
                {
                    criteria.RequiredFilterGroup.AddFilter(TaxonomyCustomProperty.LanguageId, CriteriaFilterOperator.EqualTo, this.RequestInformation.ContentLanguage);
                }
            }

            try
            {
				using (SqlConnection sqlConnection = new SqlConnection(this.RequestInformation.ConnectionString))
				{
					using (SqlCommand sqlCommand = sqlConnection.CreateCommand())
					{
						criteria.PopulateCommand(sqlCommand, columnMap, viewName);

						// execute the reader
						sqlConnection.Open();
						using (DbDataReader reader = sqlCommand.ExecuteReader(CommandBehavior.CloseConnection))
						{
							// collect the results
							while (reader.Read())
							{
								//gets all the info from the datareeader object and places it into an object
								taxonomyDataList.Add(this.GetTaxonomyDataFromReader(reader));
							}

							// get the total records result set
							reader.NextResult();
							reader.Read();
							// The count must come back as an int in the first column of the second
							// result set's row.
							criteria.PagingInfo.TotalRecords = reader.GetInt32(0);
						}
					}
				}
            }
            catch
            {
                throw;
            }
            return taxonomyDataList;
        }

        /// <summary>
        /// Gets URL_Alias from the cms_GetUrlAlias function using ContentId and ContentLanguage.
        /// </summary>
        /// <param name="ContentId"></param>
        /// <param name="ContentLanguage"></param>
        /// <returns></returns>
        public string GetUrlAlias(Int64 ContentId, Int32 ContentLanguage)
        {
            string URL_AliasStr = String.Empty;
			using (SqlConnection con = new SqlConnection(this.RequestInformation.ConnectionString))
			{
				// Parameterized text query that selects aliasName from the cms_GetUrlAlias
				// table-valued function. ExecuteScalar returns only the first column of the first
				// row, and null when there are no rows; ReadDbString then turns that into the
				// returned string.
				using (SqlCommand cmd = new SqlCommand("Select aliasName from dbo.cms_GetUrlAlias(@ContentId,@ContentLanguage)", con))
				{
					cmd.CommandType = CommandType.Text;
					cmd.Parameters.Add("@ContentId", SqlDbType.BigInt).Value = ContentId;
					cmd.Parameters.Add("@ContentLanguage", SqlDbType.Int).Value = ContentLanguage;
					con.Open();
					URL_AliasStr = EkFunctions.ReadDbString(cmd.ExecuteScalar());
				}
			}

			return URL_AliasStr;
        }

        /// <summary>
        /// Creates TaxonomyData object from a record from a view or  stored procedure returning a DbDataReader object
        /// </summary>
        /// <param name="reader"></param>
        /// <returns></returns>
        private TaxonomyData GetTaxonomyDataFromReader(DbDataReader reader)
        {
            TaxonomyData taxonomyData = new TaxonomyData();
            // Nullable numeric columns get defaults: 0 for ids, the parent and the template, -1
            // for folder_id and the language.
            taxonomyData.TaxonomyId = EkFunctions.ReadDbLongNumber(reader["taxonomy_id"], 0);
            taxonomyData.TaxonomyIdPath = EkFunctions.ReadDbString(reader["taxonomy_id_path"]);
            taxonomyData.TaxonomyType = (EkEnumeration.TaxonomyType)EkFunctions.ReadDbWholeNumber(reader["taxonomy_type"]);
            taxonomyData.TaxonomyName = EkFunctions.ReadDbString(reader["taxonomy_name"]);
            taxonomyData.TaxonomyDescription = EkFunctions.ReadDbString(reader["taxonomy_description"]);
            taxonomyData.TaxonomyLevel = EkFunctions.ReadDbWholeNumber(reader["taxonomy_level"]);
            taxonomyData.TaxonomyPath = EkFunctions.ReadDbString(reader["taxonomy_path"]);
            // Convert.ToDateTime and Convert.ToBoolean throw InvalidCastException on DBNull, so
            // taxonomy_date_created, haschildren and visible must never be null in the view.
            taxonomyData.TaxonomyCreatedDate = Convert.ToDateTime(reader["taxonomy_date_created"]);
            taxonomyData.TaxonomyParentId = EkFunctions.ReadDbLongNumber(reader["taxonomy_parent_id"], 0);
            taxonomyData.TaxonomyItemCount = EkFunctions.ReadDbWholeNumber(reader["item_count"]);
            taxonomyData.TaxonomyHasChildren = Convert.ToBoolean(reader["haschildren"]);
            taxonomyData.TemplateInherited = EkFunctions.ReadDbBool(reader["inherit_template"]);
            taxonomyData.TemplateInheritedFrom = EkFunctions.ReadDbLongNumber(reader["inherit_template_from"], 0);
            taxonomyData.TemplateId = EkFunctions.ReadDbLongNumber(reader["template_id"], 0);
            taxonomyData.FolderId = EkFunctions.ReadDbLongNumber(reader["folder_id"], -1);
            taxonomyData.TaxonomyImage = EkFunctions.ReadDbString(reader["image_url"]);
            taxonomyData.CategoryUrl = EkFunctions.ReadDbString(reader["category_url"]);
            taxonomyData.Visible = Convert.ToBoolean(reader["visible"]);
            taxonomyData.TaxonomyLanguage = EkFunctions.ReadDbWholeNumber(reader["taxonomy_language_id"], -1);
            // The language name is not read from the row and is always left empty.
            taxonomyData.TaxonomyLanguageName = "";
            return taxonomyData;
        }

        /// <summary>
        /// Maps TaxonomyProperty values to column names in the taxonomy list views. It is built on
        /// each call because GetList may edit it. Duplicate keys in the initializer would throw
        /// ArgumentException when the map is built.
        /// </summary>
        private Dictionary<TaxonomyProperty, string> GetColumnMap()
        {
            var map = new Dictionary<TaxonomyProperty, string>
				  {
					  {TaxonomyProperty.TaxonomyCreateDate, "taxonomy_date_created"},
					  {TaxonomyProperty.BaseId, "taxonomy_id"},
					  {TaxonomyProperty.TaxonomyLanguage, "taxonomy_language_id"},
					  {TaxonomyProperty.TaxonomyLevel, "taxonomy_level"},
					  {TaxonomyProperty.TaxonomyName, "taxonomy_name"},
					  {TaxonomyProperty.TaxonomyParentId, "taxonomy_parent_id"},
					  {TaxonomyProperty.TaxonomyPath, "taxonomy_path"},
					  {TaxonomyProperty.TemplateId, "template_id"},
					  {TaxonomyProperty.TaxonomyType, "taxonomy_type"},
					  {TaxonomyProperty.TaxonomyItemCount, "item_count"},
					  {TaxonomyProperty.HasChildren, "haschildren"},
					  {TaxonomyProperty.TaxonomyDisplayOrder, "taxonomy_display_order"},
					  {TaxonomyProperty.TaxonomyIdPath, "taxonomy_id_path"},
					  {TaxonomyProperty.TaxonomyDescription, "taxonomy_description"},
					  {TaxonomyProperty.TemplateInheritedFrom, "inherit_template_from"},
					  {TaxonomyProperty.TemplateInherited, "inherit_template"},
					  {TaxonomyProperty.FolderId, "folder_id"},
					  {TaxonomyProperty.Image, "image_url"},
					  {TaxonomyProperty.CategoryUrl, "category_url"},
					  {TaxonomyProperty.Visible, "visible"}
				  };
            return map;
        }

        /// <summary>
        /// Get custom column map
        /// </summary>
        /// <returns></returns>
        private Dictionary<TaxonomyCustomProperty, string> GetCustomColumnMap()
        {
            // Maps TaxonomyCustomProperty values to columns of the custom-property view, combining
            // property columns with the same taxonomy columns used by GetColumnMap.
            var map = new Dictionary<TaxonomyCustomProperty, string>
				  {
					  {TaxonomyCustomProperty.PropertyId, "PropertyId"},
					  {TaxonomyCustomProperty.LanguageId, "LanguageId"},
					  {TaxonomyCustomProperty.PropertyValue, "PropertyValue"},
					  {TaxonomyCustomProperty.PropertyName, "PropertyName"},
					  {TaxonomyCustomProperty.IsEnabled, "IsEnabled"},
					  {TaxonomyCustomProperty.TaxonomyLanguage, "taxonomy_language_id"},
					  {TaxonomyCustomProperty.DataType, "DataType"},
					  {TaxonomyCustomProperty.PropertyStyleType, "PropertyStyleType"},
					  {TaxonomyCustomProperty.TaxonomyIdPath, "taxonomy_id_path"},
					  {TaxonomyCustomProperty.TaxonomyDescription, "taxonomy_description"},
					  {TaxonomyCustomProperty.TemplateInheritedFrom, "inherit_template_from"},
					  {TaxonomyCustomProperty.TemplateInherited, "inherit_template"},
					  {TaxonomyCustomProperty.FolderId, "folder_id"},
					  {TaxonomyCustomProperty.Image, "image_url"},
					  {TaxonomyCustomProperty.CategoryUrl, "category_url"},
					  {TaxonomyCustomProperty.Visible, "visible"},
					  {TaxonomyCustomProperty.TaxonomyCreateDate, "taxonomy_date_created"},
					  {TaxonomyCustomProperty.BaseId, "taxonomy_id"},
					  {TaxonomyCustomProperty.TaxonomyLevel, "taxonomy_level"},
					  {TaxonomyCustomProperty.TaxonomyName, "taxonomy_name"},
					  {TaxonomyCustomProperty.TaxonomyParentId, "taxonomy_parent_id"},
					  {TaxonomyCustomProperty.TaxonomyPath, "taxonomy_path"},
					  {TaxonomyCustomProperty.TemplateId, "template_id"},
					  {TaxonomyCustomProperty.TaxonomyType, "taxonomy_type"},
					  {TaxonomyCustomProperty.TaxonomyItemCount, "item_count"},
					  {TaxonomyCustomProperty.HasChildren, "haschildren"},
					  {TaxonomyCustomProperty.TaxonomyDisplayOrder, "taxonomy_display_order"}
				  };
            return map;
        }

        #endregion Methods

        #region Constants

        /// <summary>
        /// View names passed to PopulateCommand. The recursive view is used only when GetList gets
        /// ReturnRecursiveChildren together with a parent-id filter.
        /// </summary>
        private const string View_TaxonomyList = "cms_TaxonomyListView";
        private const string View_TaxonomyRecursiveList = "cms_TaxonomyRecursiveListView";
        private const string View_TaxonomyCustomPropertyListView = "cms_TaxonomyCustomPropertyListView";

        #endregion Constants
    }
}
