/*
 * Writes and reads currency records in the commerce database. Add, Update and Delete return early
 * when commerce is disabled. Otherwise they run a stored procedure either on a connection they
 * open and dispose themselves or, when a transaction is supplied, on that transaction's connection
 * with the command enlisted, so a caller can group several writes. Each logs any failure and
 * rethrows it. GetCurrencyList gives the criteria a column map from GetCurrencyColumnMap, reads
 * the rows from the first result set and the total record count from the second.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.Common;

using Jallavik.Cms.Common;
using Jallavik.Cms.Commerce;
using Jallavik.Cms.Commerce.Data;

namespace Jallavik.Cms.Commerce.Data
{
	/// <summary>
	/// Data accessor for Currency
	/// </summary>
	internal class CurrencyDal : CommerceDal
    {
		#region Constructor
		public CurrencyDal(EkRequestInformation requestInformation) : base(requestInformation) { }
		#endregion
		#region Stored Procedure Names
		const string Proc_AddCurrency = "ecom_AddCurrency ";
        const string Proc_UpdateCurrency = "ecom_UpdateCurrency ";
        const string Proc_DeleteCurrency = "ecom_DeleteCurrency ";
        #endregion
        #region Public Data Access Methods
        /// <summary>
        /// Inserts a currency. With a null transaction the method owns the connection: it opens it,
        /// and the using block disposes it; with a transaction, the caller's connection is used as
        /// it is and is neither opened nor closed here.
        /// </summary>
        public void Add(CurrencyData currencyData, IDbTransaction transaction)
		{
			#region Plumbing
			if (!this.IsCommerceEnabled()) return;
			bool connectionOwner = transaction == null;
			#endregion
			try
			{
				//Setup the Command object for the stored procedure
				using (DbConnection connection = connectionOwner ? GetInitializedDBConnection() : null)
				{
					// The outer using holds null when a transaction is given, which C# allows and
					// which leaves the caller's connection untouched; the command binds to
					// whichever connection applies.
					using (Command = GetInitializedDBCommand(connectionOwner ? connection : transaction.Connection))
					{
						Command.CommandType = CommandType.StoredProcedure;
						Command.CommandText = PROC_CURRENCY_CREATE;
						Command.Parameters.Add(base.InParameter("currencyid", currencyData.Id, DbType.Int32, 4));
						Command.Parameters.Add(base.InParameter("currencyname", currencyData.Name, DbType.String, 50));
						Command.Parameters.Add(base.InParameter("alphaisocode", currencyData.AlphaIsoCode, DbType.String, 3));
						Command.Parameters.Add(base.InParameter("cultureCode", currencyData.CultureCode, DbType.String, 20));
						Command.Parameters.Add(base.InParameter("isenabled", currencyData.Enabled, DbType.Boolean, 1));
						if (!connectionOwner)
						{
							// A command on a connection with a pending transaction must carry that
							// transaction, or ADO.NET providers such as SqlClient reject the
							// execute.
							Command.Transaction = (DbTransaction)transaction;
						}
						else
						{
							// Opened only in the owner case; a supplied transaction's connection
							// is used without being opened here.
							connection.Open();
						}
						Command.ExecuteNonQuery();
					}
				}
			}
			catch (Exception exc)
			{
				// Logging and then a bare throw keeps the original exception and stack trace for
				// the caller.
				EkException.LogException(exc);
				throw;
			}

		}

		/// <summary>
		/// Same connection and transaction handling as Add, running the update procedure with the
		/// same five parameters.
		/// </summary>
		public void Update(CurrencyData currencyData, IDbTransaction transaction)
		{
			#region Plumbing
			if (!this.IsCommerceEnabled()) return;
			bool connectionOwner = transaction == null;
			#endregion
			try
			{
				//Setup the Command object for the stored procedure
				using (DbConnection connection = connectionOwner ? GetInitializedDBConnection() : null)
				{
					using (Command = GetInitializedDBCommand(connectionOwner ? connection : transaction.Connection))
					{
						Command.CommandType = CommandType.StoredProcedure;
						Command.CommandText = PROC_CURRENCY_UPDATE;
						Command.Parameters.Add(base.InParameter("currencyid", currencyData.Id, DbType.Int32, 4));
						Command.Parameters.Add(base.InParameter("currencyname", currencyData.Name, DbType.String, 50));
						Command.Parameters.Add(base.InParameter("alphaisocode", currencyData.AlphaIsoCode, DbType.String, 3));
						Command.Parameters.Add(base.InParameter("cultureCode", currencyData.CultureCode, DbType.String, 20));
						Command.Parameters.Add(base.InParameter("isenabled", currencyData.Enabled, DbType.Boolean, 1));
						if (!connectionOwner)
						{
							Command.Transaction = (DbTransaction)transaction;
						}
						else
						{
							connection.Open();
						}
						Command.ExecuteNonQuery();
					}
				}
			}
			catch (Exception exc)
			{
				EkException.LogException(exc);
				throw;
			}
		}
		
		/// <summary>
		/// Deletes by id alone, with the same connection ownership rules as Add.
		/// </summary>
		public void Delete(int id, IDbTransaction transaction)
		{
			#region Plumbing
			if (!this.IsCommerceEnabled()) return;
			bool connectionOwner = transaction == null;
			#endregion
			try
			{
				//Setup the Command object for the stored procedure
				using (DbConnection connection = connectionOwner ? GetInitializedDBConnection() : null)
				{
					using (Command = GetInitializedDBCommand(connectionOwner ? connection : transaction.Connection))
					{
						Command.CommandType = CommandType.StoredProcedure;
						Command.CommandText = PROC_CURRENCY_DELETE;
						Command.Parameters.Add(base.InParameter("currencyid", id, DbType.Int32, 4));
						if (!connectionOwner)
						{
							Command.Transaction = (DbTransaction)transaction;
						}
						else
						{
							connection.Open();
						}
						Command.ExecuteNonQuery();
					}
				}
			}
			catch (Exception exc)
			{
				EkException.LogException(exc);
				throw;
			}

		}

		/// <summary>
		/// Unlike the write methods, this has no commerce check, always opens its own connection
		/// and wraps failures in an ApplicationException instead of rethrowing them.
		/// </summary>
		public List<CurrencyData> GetCurrencyList(Criteria<CurrencyProperty> criteria)
		{
			List<CurrencyData> currencyDataList = new List<CurrencyData>();
			Dictionary<CurrencyProperty, string> columnMap = GetCurrencyColumnMap();

			try
			{
				using (Connection = GetInitializedDBConnection())
				{
					using (var cmd = GetInitializedDBCommand(Connection))
					{
						criteria.PopulateCommand(cmd, columnMap, TABLE_CURRENCY);
						Connection.Open();

						// CloseConnection closes Connection when the reader is disposed; the outer
						// using then disposes it.
						using (DbDataReader reader = cmd.ExecuteReader(CommandBehavior.CloseConnection))
						{
							while (reader.Read())
							{
								currencyDataList.Add(GetCurrencyFromReader(reader));
							}

							// get the next result set
							reader.NextResult();

							//get the first row
							reader.Read();

							// read the total records column from first row
							criteria.PagingInfo.TotalRecords = reader.GetInt32(0);
						}
					}
				}
			}
			catch (Exception ex)
			{
				// Also reached when the count row is missing: with no second result set Read
				// returns false and GetInt32 throws.
				EkException.ThrowException(new ApplicationException("An error occured while retrieving currency data.", ex));
			}

			return currencyDataList;
		}

        #endregion

        #region Private Methods
        /// <summary>
        /// Pairs each CurrencyProperty with the column name the criteria uses when building its
        /// command; Id maps to lowercase currencyid while the rest use Pascal case.
        /// </summary>
        private Dictionary<CurrencyProperty, string> GetCurrencyColumnMap()
		{
			Dictionary<CurrencyProperty, string> columnMap = new Dictionary<CurrencyProperty, string>();

			columnMap.Add(CurrencyProperty.Id, "currencyid");
			columnMap.Add(CurrencyProperty.Name, "Name");
			columnMap.Add(CurrencyProperty.AlphaIsoCode, "AlphaIsoCode");
			columnMap.Add(CurrencyProperty.Enabled, "Enabled");
			columnMap.Add(CurrencyProperty.CultureCode, "CultureCode");

			return columnMap;
		}
		#endregion
	}
}
