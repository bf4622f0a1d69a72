/*
 * Updates, deletes and lists rows of content_rating_tbl with direct SQL. Each method opens its own
 * connection from the request's connection string and disposes it before returning, so no state is
 * kept between calls. GetList lets the criteria object write the query against the table through
 * the column map. It then turns each row into a ContentRatingData and reads a following result set
 * as the total count.
 */
namespace Jallavik.Cms.Content.DataIO
{
    using System.Collections.Generic;
    using System.Data;
    using System.Data.Common;
    using System.Data.SqlClient;
    using Jallavik.Cms.Common;
    using Jallavik.Cms.DataIO;

    /// <summary>
    /// Data access for content ratings (content_rating_tbl): the ratings and reviews that 043's
    /// ContentRatingAddRating writes. Adding and purging stay with EkContent; this class updates,
    /// deletes and lists them.
    /// </summary>
    internal class ContentRatingDal : BaseBusinessDal
    {
        private const string RatingTable = "content_rating_tbl";

        public ContentRatingDal(EkRequestInformation requestInformation)
            : base(requestInformation)
        {
        }

        /// <summary>
        /// Writes the rating, comments and review state of the rating with the data's id.
        /// </summary>
        public void Update(ContentRatingData data)
        {
            using (var connection = new SqlConnection(RequestInformation.ConnectionString))
            using (var command = connection.CreateCommand())
            {
                // Only rating, user_comments and state change; content, user, visitor and date
                // stay as first written. A rating_id with no row updates nothing and raises no
                // error, because the affected-row count is not checked.
                command.CommandText = "UPDATE content_rating_tbl SET rating = @rating, user_comments = @comments, state = @state WHERE rating_id = @id";
                command.Parameters.Add(SqlDbParameter.SqlInParameter("rating", data.UserRating, DbType.Int32, 4));
                // Null comments are written as an empty string rather than a database null.
                command.Parameters.Add(SqlDbParameter.SqlInParameter("comments", data.UserComments ?? string.Empty, DbType.String, -1));
                // The review state enum is stored as its integer value, and GetRatingFromReader
                // casts it back.
                command.Parameters.Add(SqlDbParameter.SqlInParameter("state", (int)data.ContentReviewState, DbType.Int32, 4));
                command.Parameters.Add(SqlDbParameter.SqlInParameter("id", data.Id, DbType.Int64, 8));
                connection.Open();
                command.ExecuteNonQuery();
            }
        }

        public void Delete(long id)
        {
            using (var connection = new SqlConnection(RequestInformation.ConnectionString))
            using (var command = connection.CreateCommand())
            {
                // Deleting an id that has no row is not an error; the count of deleted rows is
                // ignored.
                command.CommandText = "DELETE FROM content_rating_tbl WHERE rating_id = @id";
                command.Parameters.Add(SqlDbParameter.SqlInParameter("id", id, DbType.Int64, 8));
                connection.Open();
                command.ExecuteNonQuery();
            }
        }

        /// <summary>
        /// The page of ratings the criteria selects; the criteria's paging gets the total count.
        /// </summary>
        public List<ContentRatingData> GetList(Criteria<ContentRatingProperty> criteria)
        {
            var ratings = new List<ContentRatingData>();
            using (var connection = new SqlConnection(RequestInformation.ConnectionString))
            using (var command = connection.CreateCommand())
            {
                // The criteria writes the select, filter, order and paging into the command, using
                // the table name as the source and the column map to turn properties into columns.
                criteria.PopulateCommand(command, GetColumnMap(), RatingTable);
                connection.Open();
                // CloseConnection closes the connection as soon as the reader is disposed, ahead
                // of the outer using.
                using (DbDataReader reader = command.ExecuteReader(CommandBehavior.CloseConnection))
                {
                    while (reader.Read())
                    {
                        ratings.Add(GetRatingFromReader(reader));
                    }
                    // The total is set only when a second result set with a row follows and the
                    // criteria has paging info. Otherwise TotalRecords keeps whatever value it had
                    // before.
                    if (reader.NextResult() && reader.Read() && criteria.PagingInfo != null)
                    {
                        criteria.PagingInfo.TotalRecords = reader.GetInt32(0);
                    }
                }
            }
            return ratings;
        }

        /// <summary>
        /// Reads the table's own column names, the same ones GetColumnMap uses. The integer in
        /// state is cast straight to ContentReviewState.
        /// </summary>
        private static ContentRatingData GetRatingFromReader(DbDataReader reader)
        {
            return new ContentRatingData
            {
                Id = EkFunctions.ReadDbLong(reader["rating_id"]),
                ContentId = EkFunctions.ReadDbLong(reader["content_id"]),
                ContentLanguageId = EkFunctions.ReadIntegerValue(reader["content_language"]),
                UserId = EkFunctions.ReadDbLong(reader["user_id"]),
                VisitorId = EkFunctions.ReadDbString(reader["visitor_id"]),
                RatingDate = EkFunctions.ReadDbDate(reader["rating_date"]),
                UserComments = EkFunctions.ReadDbString(reader["user_comments"]),
                UserRating = EkFunctions.ReadIntegerValue(reader["rating"]),
                ContentReviewState = (EkEnumeration.ContentReviewState)EkFunctions.ReadIntegerValue(reader["state"])
            };
        }

        /// <summary>
        /// Maps each property the criteria can filter or sort on to its table column. RatingState
        /// and ContentReviewState both map to state, so a filter on either one compares the same
        /// column.
        /// </summary>
        private static Dictionary<ContentRatingProperty, string> GetColumnMap()
        {
            return new Dictionary<ContentRatingProperty, string>
            {
                { ContentRatingProperty.Id, "rating_id" },
                { ContentRatingProperty.ContentId, "content_id" },
                { ContentRatingProperty.RatingDate, "rating_date" },
                { ContentRatingProperty.UserId, "user_id" },
                { ContentRatingProperty.VisitorId, "visitor_id" },
                { ContentRatingProperty.RatingState, "state" },
                { ContentRatingProperty.ContentLanguageId, "content_language" },
                { ContentRatingProperty.ContentReviewState, "state" }
            };
        }
    }
}
