/*
 * Reads and updates localization status rows for CMS objects, mostly through stored procedures
 * that each get their own connection opened and closed within one call. GetLocalizationObjectList
 * and GetDoNotTranslateList read rows back, mapping full rows through
 * GetLocalizationObjectDataFromReader. The Mark methods share one pattern: they send the object
 * type as an int along with an object id and language ids, run the procedure, and return the row
 * id the procedure writes into an @Id output parameter. GetFolderContentListForExport assembles
 * its SQL text from constant fragments and filters content by language, type and the current
 * user's read permission. Only GetLocalizationObjectList catches exceptions; every other method
 * lets them reach the caller.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.Common;
using System.Data.SqlClient;
using Jallavik.Cms.Common;
using Jallavik.Cms.Localization;

namespace Jallavik.Cms.DataIO
{
    internal class LocalizationObjectDal : BaseBusinessDal
    {
        public LocalizationObjectDal(EkRequestInformation requestInformation) : base(requestInformation) { }

        private LocalizationObjectDal() : base(null) { }

        /// <summary>
        /// Returns a List of all LocalizationObjectData by ObjectId
        /// </summary>
        /// <param name="objectType"></param>
        /// <param name="objectId"></param>
        /// <returns></returns>
        public List<LocalizationObjectData> GetLocalizationObjectList(LocalizableCmsObjectType objectType, long objectId, int objectLanguage)
        {
            // The catch below swallows every exception, so on failure the caller gets the rows
            // mapped so far, possibly none, and cannot tell this from an object with no
            // localization rows.
            var retrunData = new List<LocalizationObjectData>();

			try
			{
				using(var connection = new SqlConnection(RequestInformation.ConnectionString))
				{
					using(SqlCommand command = connection.CreateCommand())
                {

						command.Parameters.Clear();
						// The helper builds input parameters with explicit types and sizes, 4
						// bytes for Int32 and 8 for Int64. The enum is converted to its underlying
						// int because the procedure takes an integer object type.
						command.Parameters.Add(SqlDbParameter.SqlInParameter("ObjectType", Convert.ToInt32(objectType), DbType.Int32, 4));
						command.Parameters.Add(SqlDbParameter.SqlInParameter("ObjectId", objectId, DbType.Int64, 8));
						command.Parameters.Add(SqlDbParameter.SqlInParameter("ObjectLanguage", objectLanguage, DbType.Int32, 4));
                    command.CommandText = "l10n_LocalizationObjectTable_GetObject";
                    command.CommandType = System.Data.CommandType.StoredProcedure;
                    connection.Open();
                        using (DbDataReader reader = command.ExecuteReader(CommandBehavior.CloseConnection))
                        {
                        while (reader.Read())
                        {
                            // Each row becomes one LocalizationObjectData; missing language
                            // columns become -1 in the mapper.
                            retrunData.Add(GetLocalizationObjectDataFromReader(reader));
                        }
                    }
                }
			}
            }
			catch
			{
			}

            return retrunData;
        }

		/// <summary>
		/// Unlike GetLocalizationObjectList, this method has no try block, so connection and query
		/// errors propagate to the caller.
		/// </summary>
		public List<long> GetDoNotTranslateList(int objectLanguage)
		{
			var returnData = new List<long>();
			using (var connection = new SqlConnection(RequestInformation.ConnectionString))
				{
				using (SqlCommand command = connection.CreateCommand())
					{
					command.Parameters.Clear();
					// Passing -1 turns off the language filter. Example: -1 returns the ObjectId
					// of every DoNotTranslate row in any language, while 5 returns only rows whose
					// ObjectLanguage is 5. With -1, an object flagged in two languages appears
					// twice.
					command.CommandText = "SELECT [ObjectId] FROM dbo.LocalizationObjectTable WHERE DoNotTranslate=1 AND (@ObjectLanguage = -1 OR ObjectLanguage = @ObjectLanguage)";
					command.CommandType = System.Data.CommandType.Text;
					command.Parameters.Add(SqlDbParameter.SqlInParameter("ObjectLanguage", objectLanguage, DbType.Int32, 4));
					connection.Open();
						using (DbDataReader reader = command.ExecuteReader(CommandBehavior.CloseConnection))
						{
						while (reader.Read())
						{
							returnData.Add(EkFunctions.ReadDbLong(reader["ObjectId"]));
						}
					}
					}
				}
			return returnData;
		}

        /// <summary>
        /// Returns the id of this item.
        /// </summary>
        /// <param name="objectType"></param>
        /// <param name="objectId"></param>
        /// <param name="sourceLanguage"></param>
        /// <returns></returns>
        public long MarkReadyForTranslation(LocalizableCmsObjectType objectType, long objectId, int sourceLanguage)
        {
            long retValue = 0;
			using(var connection = new SqlConnection(RequestInformation.ConnectionString))
            {
				using(SqlCommand command = connection.CreateCommand())
				{
					command.Parameters.Clear();
                command.Parameters.Add(new SqlParameter("@Id", System.Data.SqlDbType.BigInt)).Direction = System.Data.ParameterDirection.Output;
					command.Parameters.AddWithValue("@ObjectType", System.Convert.ToInt32(objectType));
					command.Parameters.AddWithValue("@ObjectId", objectId);
                // Only the source language is sent here. The Need and Out-For-Translation variants
                // also send a target language.
                command.Parameters.AddWithValue("@SourceLanguage", sourceLanguage);
                command.CommandText = "l10n_LocalizationObjectTable_MarkReadyForTranslation";
					command.CommandType = System.Data.CommandType.StoredProcedure;
					connection.Open();
					command.ExecuteNonQuery();
                    retValue = (long)command.Parameters["@Id"].Value;
                }
            }
            return retValue;
        }
        /// <summary>
		/// Returns the id of the row.
		/// </summary>
		/// <param name="objectType"></param>
		/// <param name="objectId"></param>
		/// <param name="objectLanguage"></param>
		/// <returns></returns>
        public long MarkNotReadyForTranslation(LocalizableCmsObjectType objectType, long objectId, int objectLanguage)
        {
            long retValue = 0;
			using(var connection = new SqlConnection(RequestInformation.ConnectionString))
            {
				using(SqlCommand command = connection.CreateCommand())
				{
					command.Parameters.Clear();
                command.Parameters.Add(new SqlParameter("@Id", System.Data.SqlDbType.BigInt)).Direction = System.Data.ParameterDirection.Output;
					command.Parameters.AddWithValue("@ObjectType", System.Convert.ToInt32(objectType));
					command.Parameters.AddWithValue("@ObjectId", objectId);
					command.Parameters.AddWithValue("@ObjectLanguage", objectLanguage);
                command.CommandText = "l10n_LocalizationObjectTable_MarkNotReadyForTranslation";
					command.CommandType = System.Data.CommandType.StoredProcedure;
					connection.Open();
					command.ExecuteNonQuery();
                retValue = (long)command.Parameters["@Id"].Value;
            }
            }
            return retValue;
        }

		/// <summary>
		/// Returns the id of the row.
		/// </summary>
		/// <param name="objectType"></param>
		/// <param name="objectId"></param>
		/// <param name="objectLanguage"></param>
		/// <returns></returns>
		public long MarkDoNotTranslate(LocalizableCmsObjectType objectType, long objectId, int objectLanguage)
		{
			long retValue = 0;
			using (var connection = new SqlConnection(RequestInformation.ConnectionString))
			{
				using (SqlCommand command = connection.CreateCommand())
				{
					command.Parameters.Clear();
					command.Parameters.Add(new SqlParameter("@Id", System.Data.SqlDbType.BigInt)).Direction = System.Data.ParameterDirection.Output;
					command.Parameters.AddWithValue("@ObjectType", System.Convert.ToInt32(objectType));
					command.Parameters.AddWithValue("@ObjectId", objectId);
					command.Parameters.AddWithValue("@ObjectLanguage", objectLanguage);
					command.CommandText = "l10n_LocalizationObjectTable_MarkDoNotTranslate";
					command.CommandType = System.Data.CommandType.StoredProcedure;
					connection.Open();
					command.ExecuteNonQuery();
					retValue = (long)command.Parameters["@Id"].Value;
				}
			}
			return retValue;
		}

        /// <summary>
        /// Returns the id of the row.
        /// </summary>
        /// <param name="objectType"></param>
        /// <param name="objectId"></param>
        /// <param name="targetLanguage"></param>
        /// <param name="sourceLanguage"></param>
        /// <returns></returns>
        public long MarkNeedsTranslation(LocalizableCmsObjectType objectType, long objectId, int targetLanguage, int sourceLanguage)
        {
            long retValue = 0;
			using(var connection = new SqlConnection(RequestInformation.ConnectionString))
            {
				using(SqlCommand command = connection.CreateCommand())
				{
					command.Parameters.Clear();
                command.Parameters.Add(new SqlParameter("@Id", System.Data.SqlDbType.BigInt)).Direction = System.Data.ParameterDirection.Output;
					command.Parameters.AddWithValue("@ObjectType", System.Convert.ToInt32(objectType));
					command.Parameters.AddWithValue("@ObjectId", objectId);
                command.Parameters.AddWithValue("@TargetLanguage", targetLanguage);
                command.Parameters.AddWithValue("@SourceLanguage", sourceLanguage);
                command.CommandText = "l10n_LocalizationObjectTable_MarkNeedsTranslation";
					command.CommandType = System.Data.CommandType.StoredProcedure;
					connection.Open();
					command.ExecuteNonQuery();
                    retValue = (long)command.Parameters["@Id"].Value;
                }
            }
            return retValue;
        }

        /// <summary>
        /// Returns the id of the row.
        /// </summary>
        /// <param name="objectType"></param>
        /// <param name="objectId"></param>
        /// <param name="targetLanguage"></param>
        /// <param name="sourceLanguage"></param>
        /// <returns></returns>
        public long MarkOutForTranslation(LocalizableCmsObjectType objectType, long objectId, int targetLanguage, int sourceLanguage)
        {
            long retValue = 0;
			using(var connection = new SqlConnection(RequestInformation.ConnectionString))
            {
				using(SqlCommand command = connection.CreateCommand())
				{
					command.Parameters.Clear();
                command.Parameters.Add(new SqlParameter("@Id", System.Data.SqlDbType.BigInt)).Direction = System.Data.ParameterDirection.Output;
					command.Parameters.AddWithValue("@ObjectType", System.Convert.ToInt32(objectType));
					command.Parameters.AddWithValue("@ObjectId", objectId);
                command.Parameters.AddWithValue("@TargetLanguage", targetLanguage);
                command.Parameters.AddWithValue("@SourceLanguage", sourceLanguage);
                command.CommandText = "l10n_LocalizationObjectTable_MarkOutForTranslation";
					command.CommandType = System.Data.CommandType.StoredProcedure;
					connection.Open();
					command.ExecuteNonQuery();
                    retValue = (long)command.Parameters["@Id"].Value;
                }
            }
            return retValue;
        }

        /// <summary>
        /// Returns the id of the row.
        /// </summary>
        /// <param name="objectType"></param>
        /// <param name="objectId"></param>
        /// <param name="targetLanguage"></param>
        /// <param name="sourceLanguage"></param>
        /// <param name="sourceDateModified">Last modified date from the source content object</param>
        /// <returns></returns>
        public long MarkTranslated(LocalizableCmsObjectType objectType, long objectId, int targetLanguage, int sourceLanguage, DateTime sourceDateModified)
        {
            long retValue = 0;
			using(var connection = new SqlConnection(RequestInformation.ConnectionString))
            {
				using(SqlCommand command = connection.CreateCommand())
				{
					command.Parameters.Clear();
                command.Parameters.Add(new SqlParameter("@Id", System.Data.SqlDbType.BigInt)).Direction = System.Data.ParameterDirection.Output;
					command.Parameters.AddWithValue("@ObjectType", System.Convert.ToInt32(objectType));
					command.Parameters.AddWithValue("@ObjectId", objectId);
                command.Parameters.AddWithValue("@TargetLanguage", targetLanguage);
                command.Parameters.AddWithValue("@SourceLanguage", sourceLanguage);
                // The date is sent as given, with no conversion between local time and UTC.
                command.Parameters.AddWithValue("@SourceDateModified", sourceDateModified);
                command.CommandText = "l10n_LocalizationObjectTable_MarkTranslated";
					command.CommandType = System.Data.CommandType.StoredProcedure;
					connection.Open();
					command.ExecuteNonQuery();
                    retValue = (long)command.Parameters["@Id"].Value;
                }
            }
            return retValue;
        }

		/// <summary>
		/// Reads the same procedure as GetLocalizationObjectList but sends no ObjectLanguage
		/// parameter, and keeps only the language column of each row. There is no try block, so
		/// errors propagate.
		/// </summary>
		public List<int> GetObjectLanguages(LocalizableCmsObjectType objectType, long objectId)
		{
			var retValue = new List<int>();
			using(var connection = new SqlConnection(RequestInformation.ConnectionString))
			{
				using(SqlCommand command = connection.CreateCommand())
				{
					command.Parameters.Clear();
					command.Parameters.AddWithValue("@ObjectType", System.Convert.ToInt32(objectType));
					command.Parameters.AddWithValue("@ObjectId", objectId);
					command.CommandText = "l10n_LocalizationObjectTable_GetObject";
					command.CommandType = System.Data.CommandType.StoredProcedure;
					connection.Open();
					command.ExecuteNonQuery();

					using (DbDataReader reader = command.ExecuteReader(CommandBehavior.CloseConnection))
					{
						while (reader.Read())
						{
							// A missing language reads as -1 and, like 0, is skipped; only
							// positive ids are returned, and repeats are not removed.
							int objectLanguage = EkFunctions.ReadIntegerValue(reader["ObjectLanguage"], -1);
							if (objectLanguage > 0)
							{
								retValue.Add(objectLanguage);
							}
						}
					}
				}
			}
			return retValue;
		}
        /// <summary>
        /// Returns bare ContentData objects with only Id and ContType set, for content in one
        /// language that the current user may read, taken from one folder or from the folder and
        /// all its descendants.
        /// </summary>
        internal List<ContentData> GetFolderContentListForExport(int LanguageID, long FolderID, int contentType, bool includeSubfolders)
        {
            // {0} receives the folder join source and its ON clause, and {1} receives the WHERE
            // clause.
            string sql = " SELECT content_id, content_type FROM ContentPreviewListView contentTbl join {0} {1}";
            // With includeSubfolders true, the join goes against the rows of
            // dbo.GetRecursiveChildFolders for @FolderID. Otherwise it joins a subquery that
            // yields only @FolderID itself, so a folder id that does not exist in
            // content_folder_tbl returns no rows.
            string includeSubfolderSql = includeSubfolders ? "dbo.GetRecursiveChildFolders(@FolderID,0, 1) folders on folders.folderId = contentTbl.Folder_Id" : "(select folder_id from content_folder_tbl folders WHERE folders.folder_id = @FolderID) as abc on abc.folder_id = contentTbl.Folder_Id";
            // A content_type of -1 matches every type. Private content also needs dbo.IsAllowed to
            // pass, and every row must pass dbo.CanReadContent for the user.
            var getPermissionUserIdSql = @"WHERE (
	            content_language = @Langid
                AND (@content_type = -1 OR content_type = @content_type)
	            AND (
		            private = 0 
		            OR (
			            private = 1 
			            AND dbo.IsAllowed(content_id, content_language,@UserID) = 1
		            )
	            ) 
	            and dbo.CanReadContent(content_id, content_language,@UserId) = 1 
            )";
            // Only the constant fragments above are formatted into the text, while every caller
            // value goes in as a parameter. Example: includeSubfolders false produces "... join
            // (select folder_id from content_folder_tbl ...) as abc on abc.folder_id =
            // contentTbl.Folder_Id WHERE (content_language = @Langid ...)".
            string sqlQuery = string.Format(sql, includeSubfolderSql, getPermissionUserIdSql);
            var retVal = new List<ContentData>();
			using(var connection = new SqlConnection(RequestInformation.ConnectionString))
			{
			using(SqlCommand command = connection.CreateCommand())
			{
                    command.Parameters.Clear();                    
                    command.Parameters.AddWithValue("@Langid", LanguageID);
                    command.Parameters.AddWithValue("@FolderID", FolderID);
                    // Permission checks use the user of the current request, not a caller-supplied
                    // id.
                    command.Parameters.AddWithValue("@UserId", RequestInformation.UserId);
                command.Parameters.AddWithValue("@content_type", contentType);
                    command.CommandText = sqlQuery;
					command.CommandType = System.Data.CommandType.Text;
					connection.Open();
					command.ExecuteNonQuery();
					using (DbDataReader reader = command.ExecuteReader(CommandBehavior.CloseConnection))
					{
						while (reader.Read())
						{
                            var content = new Jallavik.Cms.ContentData();
                    // Null ids and types read as -1, and a row whose id comes back as -1 is left
                    // out of the list.
                    content.Id = Jallavik.Cms.Common.EkFunctions.ReadDbLong(reader["content_id"], -1);
                    content.ContType = Jallavik.Cms.Common.EkFunctions.ReadIntegerValue(reader["content_type"], -1);
                    if (content.Id > -1)
                    {
                        retVal.Add(content);
                }
                    }
                    }
                    }
                    }
            return retVal;
        }

        /// <summary>
        /// Deletes the given content, any items that came from this id and removes any translations that 
        /// exist for this content.
        /// </summary>
        /// <param name="id"></param>
        public void Delete(long id)
        {
			using(var connection = new SqlConnection(RequestInformation.ConnectionString))
            {
				using(SqlCommand command = connection.CreateCommand())
                {

						command.Parameters.Clear();
						command.Parameters.AddWithValue("@Id", id);
                    command.CommandText = "l10n_LocalizationObjectTable_Delete";
                    command.CommandType = System.Data.CommandType.StoredProcedure;
                    connection.Open();
                    command.ExecuteNonQuery();
                }
            }
        }
        #region Private Methods

        /// <summary>
        /// Maps one row of the localization object procedure. ObjectLanguage and SourceLanguage
        /// default to -1 when missing, and the two date columns are read through ReadDbDate.
        /// </summary>
        private LocalizationObjectData GetLocalizationObjectDataFromReader(System.Data.Common.DbDataReader reader)
        {
            long id = EkFunctions.ReadDbLong(reader["Id"]);
            var objectType = EkFunctions.ReadIntegerValue(reader["ObjectType"]);
            long objectId = EkFunctions.ReadDbLong(reader["ObjectId"]);
            var objectLanguage = EkFunctions.ReadIntegerValue(reader["ObjectLanguage"], -1);
            bool doNotTranslate = EkFunctions.ReadDbBool(reader["DoNotTranslate"]);
            var readyForTranslation = EkFunctions.ReadDbDate(reader["ReadyForTranslation"]);
            var sourceLanguage = EkFunctions.ReadIntegerValue(reader["SourceLanguage"], -1);
            var souceDateModified = EkFunctions.ReadDbDate(reader["SourceDateModified"]);

            // Arguments are positional, so their order must match the LocalizationObjectData
            // constructor: id, type, object id, language, flag, ready date, source language,
            // source date.
            return new LocalizationObjectData(id, objectType, objectId, objectLanguage, doNotTranslate
                , readyForTranslation, sourceLanguage, souceDateModified);
        }


        #endregion
    }
}
