/*
 * Reads and writes content ratings and their per-object statistics in SQL Server, opening a new
 * SqlConnection for each call from the connection string in the request information. Add, Update,
 * Delete and both Purge overloads call stored procedures, and Add and Update first overwrite the
 * rating's user, visitor GUID and language with values from the current request. GetList gives the
 * criteria object a property-to-column map so it can build a paged query over content_rating_tbl,
 * and those column names must match the ones GetDataFromReader reads. GetStatistics loads one
 * summary row and then runs a second query for the count of each rating value.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Data;
using System.Data.Common;
using System.Data.SqlClient;
using Jallavik.Cms.Common;

namespace Jallavik.Cms.Community.Data
{
    /// <summary>
    /// Data access layer for ratings.
    /// </summary>
    public class RatingDal : Jallavik.Cms.DataIO.BaseBusinessDal
    {
        #region Constructor

        /// <summary>
        /// Don't expose default constructor
        /// </summary>
        RatingDal() : base(null) { }

        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="requestInformation">Preserves the state for this request.</param>
        public RatingDal(EkRequestInformation requestInformation)
            : base(requestInformation)
        { }

        #endregion Constructor

        #region Methods

        /// <summary>
        /// Get list of Rating that number of records based on the criteria.
        /// </summary>
        /// <param name="criteria">Criteria limits the number of records per page.</param>
        /// <returns>RatingData</returns>
        public List<RatingData> GetList(RatingCriteria criteria)
        {
            // Filled in the order the first result set returns rows, and stays empty if the
            // criteria match nothing.
            List<RatingData> ratings = new List<RatingData>();
            // The map lets the criteria turn RatingProperty filters and sort keys into real
            // content_rating_tbl column names.
            Dictionary<RatingProperty, string> columnMap = GetColumnMap();

            try
            {
                using (SqlConnection connection = new SqlConnection(RequestInformation.ConnectionString))
                {
                    using (SqlCommand command = connection.CreateCommand())
                    {
                        // PopulateCommand writes the SQL and its parameters. The code below needs
                        // two result sets back: the page of rating rows, then a single row whose
                        // first column is the total match count.
                        criteria.PopulateCommand(command, columnMap, "content_rating_tbl");
                        connection.Open();

                        // With CloseConnection, disposing the reader also closes the connection.
                        using (var reader = command.ExecuteReader(CommandBehavior.CloseConnection))
                        {
                            while (reader.Read())
                            {
                                ratings.Add(GetDataFromReader(reader));
                            }

                            // Move to the second result set and read its one row. For example, if
                            // 47 ratings match and the page holds 10, the loop above adds 10 items
                            // and TotalRecords becomes 47.
                            reader.NextResult();
                            reader.Read();
                            criteria.PagingInfo.TotalRecords = reader.GetInt32(0);
                        }
                    }
                }
            }
            catch (Exception)
            {
                throw;
            }

            return ratings;
        }

        /// <summary>
        /// Deletes a rating based on id
        /// </summary>
        /// <param name="ratingId">The rating id</param>
        public void Delete(long ratingId)
        {
            // Each call opens its own connection, and the using blocks close it even when the
            // procedure throws.
            using (SqlConnection connection = new SqlConnection(RequestInformation.ConnectionString))
            {
                using (SqlCommand command = connection.CreateCommand())
                {
                    command.CommandType = CommandType.StoredProcedure;
                    command.CommandText = "cms_DeleteRating";

                    command.Parameters.Add(Jallavik.Cms.SqlDbParameter.SqlInParameter("@rating_id", ratingId, DbType.Int64, 8));
                    // The deleting user's id comes from the request, not from the caller.
                    command.Parameters.Add(Jallavik.Cms.SqlDbParameter.SqlInParameter("@userid", RequestInformation.UserId, DbType.Int64, 8));

                    connection.Open();

                    command.ExecuteNonQuery();
                }
            }
        }

        /// <summary>
        /// Add a rating item
        /// </summary>
        /// <param name="ratingData">RatingData object</param>
        /// <returns>RatingData</returns>
        public RatingData Add(RatingData ratingData, long siteId)
        {
            // A non-empty client GUID from the request replaces any visitor id the caller set. An
            // empty one leaves the caller's value in place.
            if (!string.IsNullOrEmpty(RequestInformation.ClientTellaraGUID))
            {
                ratingData.VisitorId = RequestInformation.ClientTellaraGUID;
            }
            // The user id always comes from the request and overwrites the caller's. Below, only a
            // value above 0 counts as a signed-in user.
            ratingData.UserId = RequestInformation.UserId;
            // Language falls back to the default when the request has no positive content
            // language. For example, ContentLanguage 0 with DefaultContentLanguage 1033 stores
            // 1033.
            ratingData.LanguageId = RequestInformation.ContentLanguage > 0 ? RequestInformation.ContentLanguage : RequestInformation.DefaultContentLanguage;

            using (SqlConnection connection = new SqlConnection(RequestInformation.ConnectionString))
            {
                using (SqlCommand command = connection.CreateCommand())
                {
                    command.CommandType = CommandType.StoredProcedure;
                    command.CommandText = "cms_AddRating";

                    command.Parameters.Add(Jallavik.Cms.SqlDbParameter.SqlInParameter("@objectId", ratingData.ObjectId, DbType.Int64, 8));
                    // The ObjectType enum is sent as a 32-bit integer.
                    command.Parameters.Add(Jallavik.Cms.SqlDbParameter.SqlInParameter("@objecttype", ratingData.ObjectType, DbType.Int32, 4));
                    command.Parameters.Add(Jallavik.Cms.SqlDbParameter.SqlInParameter("@userid", ratingData.UserId, DbType.Int64, 8));
                    // A signed-in user (UserId > 0) is sent with visitor id "0". Only anonymous
                    // ratings carry the visitor GUID to the procedure.
                    command.Parameters.Add(Jallavik.Cms.SqlDbParameter.SqlInParameter("@visitorid", ratingData.UserId > 0 ? "0" : ratingData.VisitorId, DbType.String, 50));
                    command.Parameters.Add(Jallavik.Cms.SqlDbParameter.SqlInParameter("@userrating", ratingData.UserRating, DbType.Int32, 4));
                    command.Parameters.Add(Jallavik.Cms.SqlDbParameter.SqlInParameter("@usercomments", ratingData.UserComments, DbType.String, 1024));
                    command.Parameters.Add(Jallavik.Cms.SqlDbParameter.SqlInParameter("@ratingstate", ratingData.RatingState, DbType.Int32, 4));
                    command.Parameters.Add(Jallavik.Cms.SqlDbParameter.SqlInParameter("@languageid", ratingData.LanguageId, DbType.Int32, 4));
                    command.Parameters.Add(Jallavik.Cms.SqlDbParameter.SqlInParameter("@siteId", siteId, DbType.Int64, 8));
                    // In-out parameter: it goes in with the caller's Id and is read back after
                    // execution as the stored rating's id.
                    command.Parameters.Add(Jallavik.Cms.SqlDbParameter.SqlInOutParameter("@maxRatingID", ratingData.Id, DbType.Int64, 8));

                    connection.Open();

                    command.ExecuteNonQuery();
                    // Convert.ToInt64 turns the boxed output value into the new id. A DBNull here
                    // would throw.
                    ratingData.Id = Convert.ToInt64(command.Parameters["@maxRatingID"].Value);

                    // An id of 0 from the procedure is taken to mean this object was already rated
                    // in this language. It is raised as a CmsException, not returned.
                    if (ratingData.Id == 0)
                    {
                        throw (new CmsException("User already rated the object " + ratingData.ObjectId + " with language " + ratingData.LanguageId));
                    }

                    // If inserted user, then set visitor id to an empty string.
                    if (ratingData.UserId > 0)
                    {
                        ratingData.VisitorId = string.Empty;
                    }

                }
            }
            // The same instance that was passed in is returned, now holding the new Id and the
            // user, visitor and language values taken from the request.
            return ratingData;
        }

        /// <summary>
        /// Update a rating item
        /// </summary>
        /// <param name="ratingData">RatingData object</param>
        public void Update(RatingData ratingData, long siteId)
        {
            // Same preparation as Add: the request's GUID, user and language overwrite the
            // caller's values before the update.
            if (!string.IsNullOrEmpty(RequestInformation.ClientTellaraGUID))
            {
                ratingData.VisitorId = RequestInformation.ClientTellaraGUID;
            }
            ratingData.UserId = RequestInformation.UserId;
            ratingData.LanguageId = RequestInformation.ContentLanguage > 0 ? RequestInformation.ContentLanguage : RequestInformation.DefaultContentLanguage;

            using (SqlConnection connection = new SqlConnection(RequestInformation.ConnectionString))
            {
                using (SqlCommand command = connection.CreateCommand())
                {
                    command.CommandType = CommandType.StoredProcedure;
                    command.CommandText = "cms_UpdateRating";

                    command.Parameters.Add(Jallavik.Cms.SqlDbParameter.SqlInParameter("@objectId", ratingData.ObjectId, DbType.Int64, 8));
                    command.Parameters.Add(Jallavik.Cms.SqlDbParameter.SqlInParameter("@objecttype", ratingData.ObjectType, DbType.Int32, 4));
                    command.Parameters.Add(Jallavik.Cms.SqlDbParameter.SqlInParameter("@userid", ratingData.UserId, DbType.Int64, 8));
                    command.Parameters.Add(Jallavik.Cms.SqlDbParameter.SqlInParameter("@userrating", ratingData.UserRating, DbType.Int32, 4));
                    command.Parameters.Add(Jallavik.Cms.SqlDbParameter.SqlInParameter("@usercomments", ratingData.UserComments, DbType.String, 1024));
                    command.Parameters.Add(Jallavik.Cms.SqlDbParameter.SqlInParameter("@ratingstate", ratingData.RatingState, DbType.Int32, 4));
                    command.Parameters.Add(Jallavik.Cms.SqlDbParameter.SqlInParameter("@languageid", ratingData.LanguageId, DbType.Int32, 4));
                    // ratingData.Id picks the row to change. Unlike Add, no visitor id and no
                    // in-out id are sent.
                    command.Parameters.Add(Jallavik.Cms.SqlDbParameter.SqlInParameter("@ratingid", ratingData.Id, DbType.Int64, 8));

                    connection.Open();

                    command.ExecuteNonQuery();
                }
            }
        }

        /// <summary>
        /// Purge a rating item
        /// </summary>
        /// <param name="objectId">The objectID</param>
        /// <param name="objectType">The objectType</param>
        /// <param name="startDate">The startDate</param>
        /// <param name="endDate">The endDate</param>
        /// <returns>void</returns>
        public void Purge(long objectId, EkEnumeration.CMSObjectTypes objectType, DateTime startDate, DateTime endDate)
        {
            using (SqlConnection connection = new SqlConnection(RequestInformation.ConnectionString))
            {
                using (SqlCommand command = connection.CreateCommand())
                {
                    command.CommandType = CommandType.StoredProcedure;
                    command.CommandText = "cms_PurgeRating";

                    command.Parameters.Add(Jallavik.Cms.SqlDbParameter.SqlInParameter("@objectid", objectId, DbType.Int64, 8));
                    // The CMSObjectTypes enum is sent as an Int32.
                    command.Parameters.Add(Jallavik.Cms.SqlDbParameter.SqlInParameter("@objecttype", objectType, DbType.Int32, 4));
                    // The language is not a parameter of this method. It comes from the request
                    // with the same default fallback as Add.
                    command.Parameters.Add(Jallavik.Cms.SqlDbParameter.SqlInParameter("@languageid", RequestInformation.ContentLanguage > 0 ? RequestInformation.ContentLanguage : RequestInformation.DefaultContentLanguage, DbType.Int32, 4));
                    command.Parameters.Add(Jallavik.Cms.SqlDbParameter.SqlInParameter("@startdate", startDate, DbType.DateTime, 8));
                    command.Parameters.Add(Jallavik.Cms.SqlDbParameter.SqlInParameter("@enddate", endDate, DbType.DateTime, 8));

                    connection.Open();

                    command.ExecuteNonQuery();
                }
            }
        }

        /// <summary>
        /// Purge a rating item
        /// </summary>
        /// <param name="objectId">The objectID</param>
        /// <param name="objectType">The objectType</param>
        /// <param name="startDate">The startDate</param>
        /// <param name="endDate">The endDate</param>
        /// <param name="ratingState">The ratingState</param>
        /// <returns>void</returns>
        public void Purge(long objectId, EkEnumeration.CMSObjectTypes objectType, DateTime startDate, DateTime endDate, EkEnumeration.RatingState ratingState)
        {
            using (SqlConnection conn = new SqlConnection(RequestInformation.ConnectionString))
            {
                using (SqlCommand sqlComm = conn.CreateCommand())
                {
                    sqlComm.CommandType = CommandType.StoredProcedure;
                    sqlComm.CommandText = "cms_PurgeRating";

                    sqlComm.Parameters.Add(Jallavik.Cms.SqlDbParameter.SqlInParameter("@objectid", objectId, DbType.Int64, 8));
                    sqlComm.Parameters.Add(Jallavik.Cms.SqlDbParameter.SqlInParameter("@objecttype", objectType, DbType.Int32, 4));
                    sqlComm.Parameters.Add(Jallavik.Cms.SqlDbParameter.SqlInParameter("@languageid", RequestInformation.ContentLanguage > 0 ? RequestInformation.ContentLanguage : RequestInformation.DefaultContentLanguage, DbType.Int32, 4));
                    sqlComm.Parameters.Add(Jallavik.Cms.SqlDbParameter.SqlInParameter("@startdate", startDate, DbType.DateTime, 8));
                    sqlComm.Parameters.Add(Jallavik.Cms.SqlDbParameter.SqlInParameter("@enddate", endDate, DbType.DateTime, 8));
                    // This is the only difference from the other overload: the rating state is
                    // sent too, as an Int32.
                    sqlComm.Parameters.Add(Jallavik.Cms.SqlDbParameter.SqlInParameter("@ratingstate", ratingState, DbType.Int32, 4));

                    conn.Open();

                    sqlComm.ExecuteNonQuery();
                }
            }
        }

        /// <summary>
        /// Get RatingStatisticData based on the object id and object type.
        /// </summary>
        /// <param name="objectId">Object's id</param>
        /// <param name="objectType">Object Type</param>
        /// <returns>RatingStatisticData object</returns>
        public RatingStatisticData GetStatistics(long objectId, EkEnumeration.CMSObjectTypes objectType)
        {
            try
            {
                using (SqlConnection connection = new SqlConnection(RequestInformation.ConnectionString))
                {
                    using (SqlCommand command = connection.CreateCommand())
                    {
                        command.CommandType = CommandType.StoredProcedure;
                        command.CommandText = "cms_GetRatingStatistics";

                        command.Parameters.Add(Jallavik.Cms.SqlDbParameter.SqlInParameter("@objectId", objectId, DbType.Int64, 8));
                        command.Parameters.Add(Jallavik.Cms.SqlDbParameter.SqlInParameter("@objectType", objectType, DbType.Int32, 4));

                        connection.Open();

                        using (var reader = command.ExecuteReader(CommandBehavior.CloseConnection))
                        {
                            // Only the first row is used, because the method returns from inside
                            // the loop and ignores any further rows.
                            while (reader.Read())
                            {
                                // Building the result runs a second query on its own connection
                                // while this reader is still open.
                                return GetRatingStatisticFromReader(reader);
                            }
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                EkException.ThrowException(ex);
            }

            // Reached when the procedure returns no row, so an object with no statistics gives
            // null.
            return null;
        }

        /// <summary>
        /// Get RatingItemStatisticData based on the object id and object type.
        /// </summary>
        /// <param name="objectId">Object's id</param>
        /// <param name="objectType">Object Type</param>
        /// <returns></returns>
        List<RatingItemStatisticData> GetRatingItemStatisticData(long objectId, EkEnumeration.CMSObjectTypes objectType)
        {
            List<RatingItemStatisticData> result = new List<RatingItemStatisticData>();
            // Maps each rating value, 1 to 10, to how many times it was given, read from columns
            // r1 to r10.
            Dictionary<int, int> columns = new Dictionary<int, int>();
            try
            {
                using (SqlConnection connection = new SqlConnection(RequestInformation.ConnectionString))
                {
                    using (SqlCommand command = connection.CreateCommand())
                    {
                        // Counts are stored as one column per rating value in
                        // content_statistics_tbl, not as one row per value, so a single row holds
                        // the whole breakdown.
                        this.Command.CommandText = "select r1,r2,r3,r4,r5,r6,r7,r8,r9,r10 from  content_statistics_tbl where object_id = @objectId and object_type = @objectType";
                        this.Command.CommandType = CommandType.Text;
                        this.Command.Connection = connection;

                        this.Command.Parameters.Add(Jallavik.Cms.SqlDbParameter.SqlInParameter("@objectId", objectId, DbType.Int64, 8));
                        this.Command.Parameters.Add(Jallavik.Cms.SqlDbParameter.SqlInParameter("@objectType", objectType, DbType.Int32, 4));

                        connection.Open();

                        using (var reader = this.Command.ExecuteReader(CommandBehavior.CloseConnection))
                        {
                            while (reader.Read())
                            {
                                // Column rN becomes dictionary key N. Each value is read through
                                // ReadIntegerValue with 0 passed as its default argument.
                                columns.Add(1, EkFunctions.ReadIntegerValue(reader["r1"], 0));
                                columns.Add(2, EkFunctions.ReadIntegerValue(reader["r2"], 0));
                                columns.Add(3, EkFunctions.ReadIntegerValue(reader["r3"], 0));
                                columns.Add(4, EkFunctions.ReadIntegerValue(reader["r4"], 0));
                                columns.Add(5, EkFunctions.ReadIntegerValue(reader["r5"], 0));
                                columns.Add(6, EkFunctions.ReadIntegerValue(reader["r6"], 0));
                                columns.Add(7, EkFunctions.ReadIntegerValue(reader["r7"], 0));
                                columns.Add(8, EkFunctions.ReadIntegerValue(reader["r8"], 0));
                                columns.Add(9, EkFunctions.ReadIntegerValue(reader["r9"], 0));
                                columns.Add(10, EkFunctions.ReadIntegerValue(reader["r10"], 0));
                            }
                        }
                    }
                }
                // With no matching row the dictionary is empty and an empty list comes back. With
                // one row, ten items are produced, one for each rating value.
                if (columns.Count > 0)
                {
                    foreach (KeyValuePair<int, int> columnData in columns)
                    {
                        RatingItemStatisticData ratingStat = new RatingItemStatisticData();
                        ratingStat.Rating = columnData.Key;
                        ratingStat.Count = columnData.Value;
                        result.Add(ratingStat);
                    }
                }
            }
            catch (Exception ex)
            {
                EkException.ThrowException(ex);
            }

            return result;
        }
        /// <summary>
        /// Translate a db reader into a RatingData.
        /// </summary>
        /// <param name="reader">Object contains RatingData's record</param>
        /// <returns>RatingData object</returns>
        private RatingData GetDataFromReader(DbDataReader reader)
        {
            RatingData retVal = new RatingData();
            // These column names must match GetColumnMap and the columns the listing query
            // returns.
            retVal.Id = EkFunctions.ReadDbLong(reader["content_rating_id"]);
            retVal.ObjectId = EkFunctions.ReadDbLong(reader["object_id"]);
            // object_type and content_lang are read as whole numbers. object_type is then cast
            // straight to the enum without a range check.
            retVal.ObjectType = (EkEnumeration.CMSObjectTypes)EkFunctions.ReadDbWholeNumber(reader["object_type"]);
            retVal.LanguageId = EkFunctions.ReadDbWholeNumber(reader["content_lang"]);
            retVal.UserId = EkFunctions.ReadDbLong(reader["user_id"]);
            retVal.VisitorId = EkFunctions.ReadDbString(reader["visitor_id"]);
            retVal.RatingDate = EkFunctions.ReadDbDate(reader["rating_date"]);
            retVal.UserRating = EkFunctions.ReadDbWholeNumber(reader["user_rating"]);
            retVal.UserComments = EkFunctions.ReadDbString(reader["user_comments"]);
            // rating_state is cast to RatingState in the same way, so any stored integer becomes
            // an enum value.
            retVal.RatingState = (EkEnumeration.RatingState)EkFunctions.ReadDbWholeNumber(reader["rating_state"]);
            return retVal;
        }

        /// <summary>
        /// Translate a db reader into a RatingStatisticData.
        /// </summary>
        /// <param name="reader">Object contains RatingStatisticData's record</param>
        /// <returns>RatingStatisticData object</returns>
        private RatingStatisticData GetRatingStatisticFromReader(DbDataReader reader)
        {
            RatingStatisticData retVal = new RatingStatisticData();
            retVal.Id = EkFunctions.ReadDbLong(reader["content_statistic_id"]);
            retVal.ObjectId = EkFunctions.ReadDbLong(reader["object_id"]);
            // Here object_type is read as a long before the enum cast, unlike GetDataFromReader,
            // which reads a whole number.
            retVal.ObjectType = (EkEnumeration.CMSObjectTypes)EkFunctions.ReadDbLong(reader["object_type"]);
            // RatingCount, RatingSum and RatingAverage are columns of the cms_GetRatingStatistics
            // result, each read with 0 as the default argument.
            retVal.RatingCount = EkFunctions.ReadIntegerValue(reader["RatingCount"], 0);
            retVal.RatingSum = EkFunctions.ReadIntegerValue(reader["RatingSum"], 0);
            retVal.RatingAverage = EkFunctions.ReadDecimalValue(reader["RatingAverage"], 0);
            // Fills Ratings through a separate query using the object id and type just read, so
            // each statistics object arrives with its per-value breakdown.
            retVal.Ratings = GetRatingItemStatisticData(retVal.ObjectId, retVal.ObjectType);
            return retVal;
        }

        /// <summary>
        /// Return a dictionary of static column names to property enums.
        /// </summary>
        /// <returns></returns>
        Dictionary<RatingProperty, String> GetColumnMap()
        {
            // A new dictionary is built on every call. Its ten entries name the same
            // content_rating_tbl columns that GetDataFromReader reads, so the two must change
            // together.
            return new Dictionary<RatingProperty, string>() 
            { 
                {RatingProperty.Id, "content_rating_id" },
                {RatingProperty.ObjectId, "object_id"},
                {RatingProperty.ObjectType, "object_type"},
                {RatingProperty.LanguageId, "content_lang"},
                {RatingProperty.UserId, "user_id"},
                {RatingProperty.VisitorId, "visitor_id"},
                {RatingProperty.RatingDate, "rating_date"},
                {RatingProperty.RatingState, "rating_state"},
                {RatingProperty.UserRating, "user_rating"},
                {RatingProperty.UserComments, "user_comments"}
            };
        }
        #endregion Methods
    }
}
