/*
 * Stores and prunes each user's history of password hashes and change dates in
 * PasswordHistory_tbl. Add, Update and Delete each run a stored procedure on the base class's
 * shared Connection and Command members. GetList lets the criteria object build the query, then
 * reads a page of rows plus a total count. Purge builds its own DELETE so that only the newest or
 * most recent entries for one user survive. The column map and GetPasswordHistoryFromReader use
 * the same four column names. Add and Update log and rethrow any exception, while Delete and Purge
 * wrap SqlException, and GetList any exception, in an ApplicationException carrying an Errors
 * message.
 */
#region Using

using System;
using System.Collections.Generic;
using System.Data.Common;
using System.Data.SqlClient;
using System.Linq;
using Jallavik.Cms.Common;
using Jallavik.Cms.DataIO;
using System.Data;

#endregion

namespace Jallavik.Cms.Commerce.Data
{
    public class PasswordHistoryDal : CommerceDal
    {
        #region Constants

        #region Stored Procedures
		/// <summary>
		/// Procedure names set as CommandText by Add, Update and Delete.
		/// </summary>
		protected const string Proc_PasswordHistory_Create = "auth_PasswordHistory_Add";
		protected const string Proc_PasswordHistory_Update = "auth_PasswordHistory_Update";
        protected const string Proc_PasswordHistory_Delete = "auth_PasswordHistory_Delete";
        #endregion

        #endregion

        #region Constructor

        public PasswordHistoryDal(EkRequestInformation requestInformation)
            : base(requestInformation)
        { }

        #endregion

        #region Methods

        #region Public

        #region Manipulation

        /// <summary>
        /// Add new Password History record.
        /// </summary>
        /// <param name="passwordhistoryData">PasswordHistoryData</param>
        /// <returns>long</returns>
        public long Add(PasswordHistoryData passwordhistoryData)
        {
            try
            {
                // Open DB Connection
                using (Connection = GetInitializedDBConnection())
                {
                    using (Command = GetInitializedDBCommand(Connection))
                    {
                        // Add Command
                        Command.Connection = Connection;
                        // The procedure name replaces whatever text the command had.
                        // StoredProcedure makes the provider call it by name with the parameters
                        // added below.
                        Command.CommandText = Proc_PasswordHistory_Create;
                        Command.CommandType = CommandType.StoredProcedure;

                        // Add Parameters
                        Command.Parameters.Add(InOutParameter("PasswordHistoryId", passwordhistoryData.Id, DbType.Int64, 8));
                        // Parameter names and sizes must match the procedure's declared
                        // parameters; the hash is sent as a string of up to 255 characters.
                        Command.Parameters.Add(InParameter("userId", passwordhistoryData.UserId, DbType.Int64, 8));
                        Command.Parameters.Add(InParameter("password_hash", passwordhistoryData.PasswordHash, DbType.String, 255));
                        Command.Parameters.Add(InParameter("change_date", passwordhistoryData.ChangeDate, DbType.Date, 4));

                        // Open connection
                        Connection.Open();

                        // Execute
                        passwordhistoryData.Id = EkFunctions.ReadDbLong(Command.ExecuteScalar(), 0L);
                    }
                }
            }
            catch (Exception exception)
            {
                // The exception is logged, then rethrown with a bare throw, so the caller sees the
                // original exception and stack trace.
                EkException.LogException(exception);
                throw;
            }
            // Returns the id read from the procedure's scalar result, with 0 as the fallback given
            // to ReadDbLong.
            return passwordhistoryData.Id;
        }

        /// <summary>
        /// Updates an Password History record.
        /// </summary>
        /// <param name="passwordhistoryData">PasswordHistoryData</param>
        /// <returns>bool</returns>
        public bool Update(PasswordHistoryData passwordhistoryData)
        {
            try
            {
                // Open DB Connection
                using (Connection = GetInitializedDBConnection())
                {
                    using (Command = GetInitializedDBCommand(Connection))
                    {
                        // Add Command
                        Command.Connection = Connection;
                        // Update sends the same four values as Add, but the id is a plain input
                        // that identifies the row to change.
                        Command.CommandText = Proc_PasswordHistory_Update;
                        Command.CommandType = CommandType.StoredProcedure;

                        // Add Parameters
                        Command.Parameters.Add(InParameter("PasswordHistoryId", passwordhistoryData.Id, DbType.Int64, 8));
                        Command.Parameters.Add(InParameter("userId", passwordhistoryData.UserId, DbType.Int64, 8));
                        Command.Parameters.Add(InParameter("password_hash", passwordhistoryData.PasswordHash, DbType.String, 255));
                        Command.Parameters.Add(InParameter("change_date", passwordhistoryData.ChangeDate, DbType.Date, 4));

                        // Open connection
                        Connection.Open();

                        // Execute
                        passwordhistoryData.Id = EkFunctions.ReadDbLong(Command.ExecuteScalar(), 0L);
                    }
                }
            }
            catch (Exception exception)
            {
                EkException.LogException(exception);
                throw;
            }
            // Every path that does not throw returns true; failures reach the caller as
            // exceptions, never as false.
            return true;
        }

        /// <summary>
        /// Deletes a password history record.
        /// </summary>
        /// <param name="id">long</param>
        public void Delete(long id)
        {
            try
            {
                // Open DB Connection
                using (Connection = GetInitializedDBConnection())
                {
                    using (Command = GetInitializedDBCommand(Connection))
                    {
                        // Add Command
                        Command.Connection = Connection;
                        // Removes a single history row by its id, not by user.
                        Command.CommandText = Proc_PasswordHistory_Delete;
                        Command.CommandType = CommandType.StoredProcedure;

                        // Add Parameters
                        Command.Parameters.Add(InParameter("PasswordHistoryId", id, DbType.Int64, 8));

                        // Open connection
                        Connection.Open();

                        // Execute command
                        Command.ExecuteNonQuery();
                    }
                }
            }
            catch (SqlException exception)
            {
                // Only SqlException is wrapped here, with the database error kept as the inner
                // exception; other exception types propagate unchanged.
                EkException.ThrowException(new ApplicationException(Errors.PasswordHistory_ErrorDeleting, exception));
            }
        }

        /// <summary>
        /// Deletes a user's older history rows while keeping the newest ones by count (number), by
        /// age (days), or by both.
        /// </summary>
        public void Purge(long userId, int number, int days = 0)
        {
            // With neither limit set, the WHERE clause would match every row of the user, so the
            // method returns without touching the database.
            if (number <= 0 && days <= 0)
            {
                return;
            }

            string sqlStatement = @"DELETE FROM PasswordHistory_tbl ";

            // userId and the cutoff date are bound parameters; number is written into the text as
            // the TOP value.
            string whereClause = "WHERE userId = @userId ";

            if (number > 0)
            {
                // Keeps the number newest rows. For example, number 3 with five rows dated D1 to
                // D5 keeps D5, D4 and D3 and deletes D1 and D2. Sorting by id desc decides between
                // rows with equal change_date.
                whereClause +=
                        $@" AND 
                                Id NOT IN
                                (
                                    select top {number} Id from PasswordHistory_tbl WHERE userId = @userId
                                    order by change_date desc, id desc
                                )";
            }

            if (days > 0)
            {
                // Keeps rows changed on or after the cutoff. Both NOT IN conditions are ANDed, so
                // a row is deleted only if it is outside the newest number and also older than the
                // cutoff. For example, with number 3 and days 30, rows aged 5, 10, 40 and 90 days
                // lose only the 90-day row.
                whereClause +=  $@" AND 
                            Id NOT IN
                            (
                                select Id from PasswordHistory_tbl WHERE userId = @userId AND change_date >= @date
                            )";
            }

            try
            {
                // Open DB Connection
                using (Connection = GetInitializedDBConnection())
                {
                    using (Command = GetInitializedDBCommand(Connection))
                    {
                        // Add Command
                        Command.Connection = Connection;
                        Command.CommandText = sqlStatement + whereClause;
                        Command.CommandType = CommandType.Text;

                        // Add Parameters
                        Command.Parameters.Add(InParameter("userId", userId, DbType.Int64, 8));

                        if (days > 0)
                        {
                            // The cutoff is UtcNow minus days, so change_date is compared as UTC.
                            // The @date parameter is added only when the days clause refers to it.
                            Command.Parameters.Add(InParameter("date", DateTime.UtcNow.AddDays(-days), DbType.DateTime, 64));
                        }

                        // Open connection
                        Connection.Open();

                        // Execute command
                        Command.ExecuteNonQuery();
                    }
                }
            }
            catch (SqlException exception)
            {
                // As in Delete, only SqlException is wrapped; the statement itself runs in a
                // single ExecuteNonQuery.
                EkException.ThrowException(new ApplicationException(Errors.PasswordHistory_ErrorDeleting, exception));
            }
        }

        public List<PasswordHistoryData> GetList(Criteria<PasswordHistoryProperty> criteria)
        {
            List<PasswordHistoryData> passwordhistory = new List<PasswordHistoryData>();

            // Built once per call and passed to PopulateCommand, which uses it to turn criteria
            // properties into column names.
            Dictionary<PasswordHistoryProperty, string> columnMap = GetPasswordHistoryColumnMap();
            try
            {
                // Open DB Connection
                using (Connection = GetInitializedDBConnection())
                {
                    // Try to find a command based upon the procedure
                    using (DbCommand command = GetInitializedDBCommand(Connection))
                    {
                        // Add parameters to command, which will be passed to the stored procedure
                        criteria.PopulateCommand(command, columnMap, Table_PasswordHistory);

                        // Open Connection
                        Connection.Open();

                        // Execute Command
                        using (DbDataReader dataReader = command.ExecuteReader(CommandBehavior.CloseConnection))
                        {
                            // iterate through record set
                            while (dataReader.Read())
                            {
                                // Each row of the first result set becomes one PasswordHistoryData
                                // in query order.
                                passwordhistory.Add(GetPasswordHistoryFromReader(dataReader));
                            }

                            // Get paging info
                            dataReader.NextResult();

                            // Moves to the single row of the second result set, whose first column
                            // is the total count of matches stored in PagingInfo.
                            dataReader.Read();

                            criteria.PagingInfo.TotalRecords = dataReader.GetInt32(0);
                        }
                    }
                }
            }
            catch (Exception exception)
            {
                // Any exception, including mapping or paging errors, is wrapped with the retrieval
                // error message.
                EkException.ThrowException(new ApplicationException(Errors.PasswordHistory_ErrorRetrieving, exception));
            }
            return passwordhistory;
        }

        #endregion
        
        #endregion

        #region Private

        #region Mappers

        /// <summary>
        /// Missing and DBNull handling is left to the EkFunctions readers; Id and userId use 0 as
        /// their fallback.
        /// </summary>
        private PasswordHistoryData GetPasswordHistoryFromReader(DbDataReader reader)
        {
            PasswordHistoryData PasswordHistory = new PasswordHistoryData()
            {
                Id = EkFunctions.ReadDbLong(reader["Id"], 0L),
                UserId= EkFunctions.ReadDbLongNumber(reader["userId"], 0L),
                PasswordHash = EkFunctions.ReadDbString(reader["password_hash"]),
                ChangeDate = EkFunctions.ReadDbDate(reader["change_date"])
            };

            return PasswordHistory;
        }

        #endregion

        #region Sql to Data Mapping

        /// <summary>
        /// Returns a map of the data used between the application tier and the data tier
        /// </summary>
        /// <returns>Dictionary<PasswordHistoryProperty, string>(dataMap);</returns>
        /// <remarks>This is used by a number of the stored procedure calls</remarks>
        private Dictionary<PasswordHistoryProperty, string> GetPasswordHistoryColumnMap()
        {
            // Keys are the properties a criteria can filter or sort on; the values are
            // PasswordHistory_tbl column names, the same ones GetPasswordHistoryFromReader reads.
            Dictionary<PasswordHistoryProperty, string> dataMap = new Dictionary<PasswordHistoryProperty, string>() 
            { 
                {PasswordHistoryProperty.Id, "Id"},
                {PasswordHistoryProperty.UserId, "userId"},
                {PasswordHistoryProperty.PasswordHash, "password_hash"},
                {PasswordHistoryProperty.ChangeDate, "change_date"}
            };

            return (dataMap);
        }
        #endregion
        #endregion

        #endregion
    }
}
