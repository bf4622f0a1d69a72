/*
 * Reads and writes recurrence rows through stored procedures and a criteria-built query, opening a
 * fresh connection and command for each call. Every public method first checks IsCommerceEnabled,
 * and when it is off nothing touches the database: Save returns 0, Delete returns, and
 * GetRecurrenceList returns an empty list. Caught errors are logged and rethrown.
 * GetRecurrenceList turns RecurrenceProperty keys into column names through GetColumnMap before
 * the criteria writes its command.
 */
namespace Jallavik.Cms
{
    using System;
    using System.Collections.Generic;
    using System.Data;
    using System.Data.Common;
    using System.Data.SqlClient;
    using Jallavik.Cms.Commerce.Data;
    using Jallavik.Cms.Common;

    internal class RecurrenceDal : CommerceDal
    {
        #region private constants

        private const string Table_Recurrence = "recurrence_tbl";
        private const string Proc_SaveRecurrence = "cms_SaveRecurrence";
        private const string Proc_DeleteRecurrence = "cms_DeleteRecurrence";

        #endregion private constants

        #region constructor
        public RecurrenceDal(EkRequestInformation requestInformation)
            : base(requestInformation) { }
        #endregion constructor

        #region public API
        /// <summary>
        /// Returns the id that the procedure writes back to recurrenceId and also stores it on the
        /// object passed in. The current Id goes in as an in-out value, so one call serves both new
        /// and existing records.
        /// </summary>
        public long Save(RecurrenceData RecurrenceData)
        {
            if (!this.IsCommerceEnabled())
            {
                return 0;
            }

            try
            {
                // Connection and Command are inherited members assigned here, and the using blocks
                // dispose them when the call ends.
                using (Connection = this.GetInitializedDBConnection())
                using (Command = this.GetInitializedDBCommand(this.Connection))
                {
                    this.Command.Connection = this.Connection;
                    this.Command.CommandText = Proc_SaveRecurrence;
                    this.Command.CommandType = CommandType.StoredProcedure;
                    this.Command.Parameters.Add(this.InOutParameter("recurrenceId", RecurrenceData.Id, DbType.Int64, 8));
                    this.Command.Parameters.Add(this.InParameter("type", RecurrenceData.RecurrenceType, DbType.Int32, 4));
                    this.Command.Parameters.Add(this.InParameter("startDate", RecurrenceData.StartDateUtc, DbType.DateTime, 4));
                    this.Command.Parameters.Add(this.InParameter("endDate", RecurrenceData.EndDateUtc, DbType.DateTime, 4));
                    this.Command.Parameters.Add(this.InParameter("multiple", RecurrenceData.RecurrenceMultiple, DbType.Int32, 4));
                    this.Command.Parameters.Add(this.InParameter("dayOfWeekMask", RecurrenceData.Days, DbType.Int32, 4));
                    this.Command.Parameters.Add(this.InParameter("intervals", RecurrenceData.Intervals, DbType.Int32, 4));
                    // The last three parameters are fixed constants and do not depend on the
                    // RecurrenceData passed in.
                    this.Command.Parameters.Add(this.InParameter("originatingTimeZone", "", DbType.String, 50));
                    this.Command.Parameters.Add(this.InParameter("dayOfPeriod", 0, DbType.Int32, 4));
                    this.Command.Parameters.Add(this.InParameter("monthOfYear", 0, DbType.Int32, 4));
                    this.Connection.Open();
                    this.Command.ExecuteNonQuery();
                    // This is read after ExecuteNonQuery because the output value is set only once
                    // the procedure has run. The cast needs a non-null Int64 value to come back.
                    RecurrenceData.Id = (long)Command.Parameters["recurrenceId"].Value;
                }
            }
            catch (SqlException e)
            {
                // A bare throw keeps the original stack trace for callers after the exception is
                // logged.
                EkException.LogException(e);
                throw;
            }

            return RecurrenceData.Id;
        }

        public void Delete(long id)
        {
            if (!this.IsCommerceEnabled())
            {
                return;
            }

            try
            {
                using (Connection = this.GetInitializedDBConnection())
                using (Command = this.GetInitializedDBCommand(this.Connection))
                {
                    this.Command.Connection = this.Connection;
                    this.Command.CommandText = Proc_DeleteRecurrence;
                    this.Command.CommandType = CommandType.StoredProcedure;
                    this.Command.Parameters.Add(this.InParameter("RecurrenceId", id, DbType.Int64, 8));
                    this.Connection.Open();
                    this.Command.ExecuteNonQuery();
                }
            }
            catch (SqlException e)
            {
                EkException.LogException(e);
                throw;
            }
        }

        public List<RecurrenceData> GetRecurrenceList(Criteria<RecurrenceProperty> criteria)
        {
            if (!this.IsCommerceEnabled())
            {
                return new List<RecurrenceData>();
            }

            var items = new List<RecurrenceData>();
            Dictionary<RecurrenceProperty, string> columnToFieldMap = GetColumnMap();

            try
            {
                using (Connection = GetInitializedDBConnection())
                using (var command = GetInitializedDBCommand(Connection))
                {
                    // The criteria writes the SQL and its parameters into the command, using the
                    // column map to turn each RecurrenceProperty into a column of recurrence_tbl.
                    criteria.PopulateCommand(command, columnToFieldMap, Table_Recurrence);
                    Connection.Open();

                    // CommandBehavior.CloseConnection closes the connection as soon as the reader
                    // is disposed, ahead of the outer using.
                    using (DbDataReader reader = command.ExecuteReader(CommandBehavior.CloseConnection))
                    {
                        while (reader.Read())
                        {
                            items.Add(GetRecurrenceFromReader(reader));
                        }

                        // The query must return a second result set whose first column holds the
                        // total count. That count is stored in criteria.PagingInfo.TotalRecords,
                        // so callers read it from the criteria they passed in.
                        reader.NextResult();
                        reader.Read();
                        criteria.PagingInfo.TotalRecords = reader.GetInt32(0);
                    }
                }
            }
            catch (Exception e)
            {
                // Unlike Save and Delete, this catches every exception type, not only
                // SqlException, before logging and rethrowing it.
                EkException.LogException(e);
                throw;
            }

            return items;
        }

        private RecurrenceData GetRecurrenceFromReader(DbDataReader reader)
        {
            // Type is read as an int and cast to the enum, and then the overload that takes the
            // type builds the object. A column value that is not an int throws
            // InvalidCastException.
            var recurrenceType = (RecurrenceType)(int)reader["Type"];

            return this.GetRecurrenceFromReader(reader, recurrenceType);
        }

        /// <summary>
        /// Maps each criteria property to its column name, for example DaysOfWeek to DayOfWeekMask,
        /// and is built fresh on every call.
        /// </summary>
        private Dictionary<RecurrenceProperty, string> GetColumnMap()
        {
            return new Dictionary<RecurrenceProperty, string>
            {
                { RecurrenceProperty.Id, "RecurrenceId" },
                { RecurrenceProperty.RecurrenceType, "Type" },
                { RecurrenceProperty.StartDateUtc, "StartDate" },
                { RecurrenceProperty.EndDateUtc, "EndDate" },
                { RecurrenceProperty.DaysOfWeek, "DayOfWeekMask" },
                { RecurrenceProperty.Multiple, "Multiple" },
                { RecurrenceProperty.Intervals, "intervals" }
            };
        }
        #endregion
    }
}
