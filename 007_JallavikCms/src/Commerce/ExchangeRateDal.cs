/*
 * Saves, deletes and reads currency exchange rates, and does nothing when commerce is disabled.
 * Save and Delete each open a fresh connection, bind the rate's key values to a stored procedure
 * and run it. Both public reads share one private routine: it lets the criteria object build the
 * query against either the rate table or the current-rate view, maps each row to an
 * ExchangeRateData, and then reads a total-count result set. Connection and Command are inherited
 * instance members that each call reassigns and disposes. Database errors are logged and then
 * rethrown.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.Common;
using System.Data.SqlClient;
using Jallavik.Cms.Commerce.Data;
using Jallavik.Cms.Common;

namespace Jallavik.Cms.Commerce
{
    /// <summary>
    /// Class for persisting exchange rates
    /// </summary>
    internal class ExchangeRateDal : CommerceDal
    {
        #region Constants
        /// <summary>
        /// Full rate table, queried by GetExchangeRateList.
        /// </summary>
        private const string Table_ExchangeRate = "exchange_rate_tbl";
        /// <summary>
        /// View queried by GetCurrentExchangeRateList; which rows it returns is defined in the
        /// database.
        /// </summary>
        private const string View_CurrentExchangeRate = "ecom_CurrentExchangeRateListView";

        private const string Proc_SaveExchangeRate = "ecom_SaveExchangeRate";
        private const string Proc_DeleteExchangeRate = "ecom_DeleteExchangeRate";
        #endregion

        #region Constructor
        public ExchangeRateDal(Jallavik.Cms.Common.EkRequestInformation requestInformation) 
            : base(requestInformation)
        { 
        }
        #endregion

        #region Save, Delete
        /// <summary>
        /// Saves the exchange rate data.
        /// </summary>
        /// <param name="exchangeRateData">The exchange rate data.</param>
        /// <exception cref="System.Data.SqlClient.SqlException"></exception>
        public void Save(ExchangeRateData exchangeRateData)
        { 
            // With commerce disabled the save returns silently and the database is not touched.
            if (!IsCommerceEnabled()) return;
            
            try
            {
                using (Connection = GetInitializedDBConnection())
                using (Command = this.GetInitializedDBCommand(Connection))
                {
                    Command.Connection = Connection;
                    Command.CommandText = Proc_SaveExchangeRate;
                    Command.CommandType = CommandType.StoredProcedure;
                    // The last argument of each InParameter call is passed through as the
                    // parameter size.
                    Command.Parameters.Add(InParameter("baseCurrencyId", exchangeRateData.BaseCurrencyId, DbType.Int64, 8));
                    Command.Parameters.Add(InParameter("exchangeCurrencyId", exchangeRateData.ExchangeCurrencyId, DbType.Int64, 50));
                    Command.Parameters.Add(InParameter("rate", exchangeRateData.Rate, DbType.Decimal, 5));
                    Command.Parameters.Add(InParameter("effectiveDate", exchangeRateData.EffectiveDate, DbType.DateTime, 8));
                    
                    // The connection opens only after every parameter is bound; the using blocks
                    // dispose the command and the connection even if execution throws.
                    Connection.Open();
                    Command.ExecuteNonQuery();
                }
            }
            catch (SqlException exc)
            {
                // Only SqlException is caught here; the bare throw keeps the original stack trace,
                // and other exception types propagate without being logged.
                EkException.LogException(exc);
                throw;
            }
        }
        
        /// <summary>
        /// Deletes the specified exchange rate data.
        /// </summary>
        /// <param name="exchangeRateData">The exchange rate data.</param>
        /// <exception cref="System.Data.SqlClient.SqlException"></exception>
        public void Delete(ExchangeRateData exchangeRateData)
        {
            if (!IsCommerceEnabled()) return;

            try
            {
                using (Connection = GetInitializedDBConnection())
                using (Command = this.GetInitializedDBCommand(Connection))
                {
                    Command.Connection = Connection;
                    Command.CommandText = Proc_DeleteExchangeRate;
                    Command.CommandType = CommandType.StoredProcedure;
                    // A rate is identified by base currency, exchange currency and effective date;
                    // the rate value itself is not sent.
                    Command.Parameters.Add(InParameter("baseCurrencyId", exchangeRateData.BaseCurrencyId, DbType.Int64, 8));
                    Command.Parameters.Add(InParameter("exchangeCurrencyId", exchangeRateData.ExchangeCurrencyId, DbType.Int64, 50));
                    Command.Parameters.Add(InParameter("effectiveDate", exchangeRateData.EffectiveDate, DbType.DateTime, 8));
                    
                    Connection.Open();
                    Command.ExecuteNonQuery();
                }
            }
            catch (SqlException exc)
            {
                EkException.LogException(exc);
                throw;
            }
        }
        #endregion

        #region Read
        /// <summary>
        /// Gets the current exchange rate list.
        /// </summary>
        /// <param name="criteria">PagingInfo Info containing exchange rate property</param>
        /// <returns>List of ExchangeRateData</returns>
        public List<ExchangeRateData> GetCurrentExchangeRateList(Criteria<ExchangeRateProperty> criteria)
        {   
            return GetExchangeRateList(criteria, View_CurrentExchangeRate);
        }

        /// <summary>
        /// Gets the exchange rate list.
        /// </summary>
        /// <param name="criteria">PagingInfo Info containing exchange rate property</param>
        /// <returns>List of ExchangeRateData</returns>
        public List<ExchangeRateData> GetExchangeRateList(Criteria<ExchangeRateProperty> criteria)
        {
            return GetExchangeRateList(criteria, Table_ExchangeRate);
        }
   
        /// <summary>
        /// Shared by both public reads and differing only in the table or view queried, e.g.
        /// "ecom_CurrentExchangeRateListView" for the current list.
        /// </summary>
        private List<ExchangeRateData> GetExchangeRateList(Criteria<ExchangeRateProperty> criteria, string tableName)
        {
            // Returns an empty list when commerce is off, leaving criteria.PagingInfo.TotalRecords
            // unchanged.
            if (!IsCommerceEnabled()) return new List<ExchangeRateData>();

            List<ExchangeRateData> exchangeRateDataList = new List<ExchangeRateData>();
            // Maps the criteria's property enum to column names, e.g. TargetCurrencyId becomes the
            // ExchangeCurrencyId column.
            Dictionary<ExchangeRateProperty, string> columnMaps = this.GetColumnMap();

            try
            {    
                using (Connection = GetInitializedDBConnection())
                using (DbCommand command = this.GetInitializedDBCommand(Connection))
                {
                    // The criteria writes the command text and its filter and paging parameters
                    // for the given table or view.
                    criteria.PopulateCommand(command, columnMaps, tableName);
                    Connection.Open();

                    // CloseConnection makes disposing the reader close the connection as well.
                    using (DbDataReader reader = command.ExecuteReader(CommandBehavior.CloseConnection))
                    {
                        while (reader.Read())
                        {
                            exchangeRateDataList.Add(GetExchangeRateFromReader(reader));
                        }

                        // The query is expected to return a second result set whose first row
                        // holds the total record count. If that row is missing, Read returns false
                        // and GetInt32 throws, which is then logged and rethrown.
                        reader.NextResult();
                        reader.Read();
                        // Stores the total across all pages, not just this page's row count, so
                        // the caller can work out the page count.
                        criteria.PagingInfo.TotalRecords = reader.GetInt32(0);
                    }
                }
            }
            catch (Exception exc)
            {
                // Unlike Save and Delete, this catch logs every exception type before rethrowing.
                EkException.LogException(exc);
                throw;
            }

            return exchangeRateDataList;
        }

        /// <summary>
        /// Builds one rate from the reader's current row; the column names must match those used in
        /// GetColumnMap.
        /// </summary>
        private ExchangeRateData GetExchangeRateFromReader(DbDataReader reader)
        {
            return new ExchangeRateData
            {
                BaseCurrencyId = EkFunctions.ReadDbWholeNumber(reader["BaseCurrencyId"]),
                ExchangeCurrencyId = EkFunctions.ReadDbWholeNumber(reader["ExchangeCurrencyId"]),
                Rate = EkFunctions.ReadDbDecimal(reader["Rate"]),
                EffectiveDate = EkFunctions.ReadDbDate(reader["EffectiveDate"])
            };
        }
     
        /// <summary>
        /// Builds a new dictionary on each call.
        /// </summary>
        private Dictionary<ExchangeRateProperty, string> GetColumnMap()
        { 
            return new Dictionary<ExchangeRateProperty, string>
            {
                { ExchangeRateProperty.BaseCurrencyId, "BaseCurrencyId" }, 
                { ExchangeRateProperty.TargetCurrencyId, "ExchangeCurrencyId" }, 
                { ExchangeRateProperty.Rate, "Rate" }, 
                { ExchangeRateProperty.EffectiveDate, "EffectiveDate" }
            };
        }
        #endregion
    }
}
