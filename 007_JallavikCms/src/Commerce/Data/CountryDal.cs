/*
 * Saves, deletes and lists country records in the commerce database through stored procedures and
 * a query built by a criteria object. Save and Delete return without touching the database when
 * commerce is disabled. They turn a SqlException into an application error by searching its
 * message for a constraint name or a known message text. Each method assigns the inherited
 * Connection member, and Save and Delete also the inherited Command member, and dispose them at
 * the end of their using blocks. GetCountryList uses GetColumnMap to tell the criteria which
 * column each CountryProperty names, and GetCountryFromReader to turn each row into a CountryData.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.Common;

using Microsoft.Practices.EnterpriseLibrary.Validation;
using Microsoft.Practices.EnterpriseLibrary.Validation.Validators;

using Jallavik.Cms.Common;

namespace Jallavik.Cms.Commerce.Data
{
	/// <summary>
	/// Data accessor for Country Information
	/// </summary>
	internal class CountryDal : CommerceDal
    {
		#region Private Variables
		/// <summary>
		/// Table name handed to the criteria in GetCountryList along with the column map.
		/// </summary>
		private const string Table_Country = "country_tbl";
		private const string Proc_SaveCountry = "ecom_SaveCountry";
		private const string Proc_DeleteCountry = "ecom_DeleteCountry";

		#endregion

		#region Constructors
		public CountryDal(EkRequestInformation requestInformation) : base(requestInformation) { }
		
        #endregion

        #region Public Data Access Methods
        /// <summary>
        /// Runs ecom_SaveCountry for both new and existing countries; returns 0 when commerce is
        /// disabled, otherwise the Id already on countryData, since no output parameter is read
        /// back.
        /// </summary>
        public long Save(CountryData countryData)
		{
			if (!this.IsCommerceEnabled()) return 0;
			try
			{
				using (Connection = GetInitializedDBConnection())
				{
					using (Command = GetInitializedDBCommand(Connection))
					{
						Command.Connection = Connection;
						Command.CommandText = Proc_SaveCountry;
						Command.CommandType = CommandType.StoredProcedure;

						// The size arguments cap each value: 50 characters for the name, 2 for the
						// short ISO code and 3 for the long ISO code.
						Command.Parameters.Add(base.InParameter("countryId", countryData.Id, DbType.Int32, 4));
						Command.Parameters.Add(base.InParameter("name", countryData.Name, DbType.String, 50));
						Command.Parameters.Add(base.InParameter("shortIsoCode", countryData.ShortIsoCode, DbType.String, 2));
						Command.Parameters.Add(base.InParameter("LongIsoCode", countryData.LongIsoCode, DbType.String, 3));
						Command.Parameters.Add(base.InParameter("enabled", countryData.Enabled, DbType.Boolean, 1));
						Connection.Open();
						Command.ExecuteNonQuery();
					}
				}
			}
			catch (System.Data.SqlClient.SqlException ex)
			{
				// use the UC_Country_LongIsoCode is the name of constraint in the table country. We should use the same name here
				//To determine what constraint the exception is thrown by

				if (ex.Message.Contains("UC_Country_LongIsoCode"))
					{
						// A clash on the long ISO code becomes a validation result tied to the
						// LongIsoCode property, and the exception is logged at Information level
						// rather than as an error.
						ValidationResults vri = new ValidationResults();
						vri.AddResult(new ValidationResult(Errors.Country_LongIsoCodeInUse, countryData, "LongIsoCode", "", null));
						EkException.ThrowException(new CmsException(Errors.Country_ErrorSaving + " " + Errors.Country_LongIsoCodeInUse, vri), System.Diagnostics.EventLogEntryType.Information);

						
					}

					// use the UC_Country_ShortIsoCode is the name of constraint in the table country. We should use the same name here
					//To determine what constraint the exception is thrown by
				if (ex.Message.Contains("UC_Country_ShortIsoCode"))
				{
					ValidationResults vri = new ValidationResults();
					// Same handling as the long code, tied to the ShortIsoCode property instead.
					vri.AddResult(new ValidationResult(Errors.Country_ShortCodeInUse, countryData, "ShortIsoCode", "", null));
					EkException.ThrowException(new CmsException(Errors.Country_ErrorSaving + " " + Errors.Country_ShortCodeInUse, vri), System.Diagnostics.EventLogEntryType.Information);

				}
				// Matches plain message text rather than a constraint name, so a message worded
				// any other way falls through to the generic saving error.
				if (ex.Message.Contains("Country name already exist"))
				{
					EkException.ThrowException(new ApplicationException(Errors.Country_Exist, ex));
				}

				// Every SqlException reaches this generic error when no check above matches;
				// exception types other than SqlException are not caught by this handler.
				EkException.ThrowException(new ApplicationException(Errors.Country_ErrorSaving, ex));
			}
			return (countryData.Id);
		}

		public void Delete(int id)
		{
			if (!this.IsCommerceEnabled()) return;
			try
			{
				using (Connection = GetInitializedDBConnection())
				{
					using (Command = GetInitializedDBCommand(Connection))
					{
						Command.Connection = Connection;
						Command.CommandText = Proc_DeleteCountry;
						Command.CommandType = CommandType.StoredProcedure;
						Command.Parameters.Add(base.InParameter("countryId", id, DbType.Int64, 8));
						Connection.Open();
						Command.ExecuteNonQuery();
					}
				}

			}
			catch (System.Data.SqlClient.SqlException ex)
			{
				// A message containing "Invalid Country ID" becomes a not-exists error; every
				// other SqlException becomes a generic deleting error.
				if (ex.Message.Contains("Invalid Country ID"))
				{
					EkException.ThrowException(new ApplicationException(Errors.Country_NotExist, ex));
				}
				EkException.ThrowException(new ApplicationException(Errors.Country_ErrorDeleting, ex));
			}
		}

		public List<CountryData> GetCountryList(Criteria<CountryProperty> criteria)
		{
			List<CountryData> countryList = new List<CountryData>();
			Dictionary<CountryProperty, string> columnMap = GetColumnMap();
			try
			{
				using (Connection = GetInitializedDBConnection())
				{
					using (var cmd = GetInitializedDBCommand(Connection))
					{
						// The reader below expects this command to yield two result sets: the
						// matching country rows, then one row whose first column holds the total
						// record count.
						criteria.PopulateCommand(cmd, columnMap, Table_Country);
						Connection.Open();

						// CloseConnection closes Connection when the reader is disposed, before
						// the outer using disposes it as well.
						using (DbDataReader dr = cmd.ExecuteReader(CommandBehavior.CloseConnection))
						{
							while (dr.Read())
							{
								countryList.Add(GetCountryFromReader(dr));
							}

							// get the next result set
							dr.NextResult();
							//get the first row
							dr.Read();
							// read the total records column from first row
							criteria.PagingInfo.TotalRecords = dr.GetInt32(0);
						}
					}
				}
			}
			catch (Exception ex)
			{
				// Any failure is wrapped as a retrieving error, including a missing count row:
				// with no second result set Read returns false and GetInt32 throws.
				EkException.ThrowException(new ApplicationException(Errors.Country_ErrorRetrieving, ex));
			}
			return countryList;
		}
		#endregion

		#region Private Methods

		/// <summary>
		/// Columns are read by name, so the list query must return countryId, name, ShortIsoCode,
		/// LongIsoCode and enabled; 0 is passed with the Id and true with Enabled to the
		/// EkFunctions helpers.
		/// </summary>
		private CountryData GetCountryFromReader(DbDataReader reader)
		{
			CountryData country = new CountryData()
			{
				Id = EkFunctions.ReadDbWholeNumber(reader["countryId"], 0),
				Name = EkFunctions.ReadDbString(reader["name"]),
				ShortIsoCode = EkFunctions.ReadDbString(reader["ShortIsoCode"]),
				LongIsoCode = EkFunctions.ReadDbString(reader["LongIsoCode"]),
				Enabled = EkFunctions.ReadDbBool(reader["enabled"], true)

			};
			return country;
		}



		/// <summary>
		/// A new map is built on each call, pairing each CountryProperty the criteria may use with
		/// its column name in country_tbl.
		/// </summary>
		private Dictionary<CountryProperty, string> GetColumnMap()
		{
			Dictionary<CountryProperty, string> columnMap = new Dictionary<CountryProperty, string>();

			columnMap.Add(CountryProperty.Id, "CountryId");
			columnMap.Add(CountryProperty.Name, "Name");
			columnMap.Add(CountryProperty.ShortIsoCode, "ShortIsoCode");
			columnMap.Add(CountryProperty.LongIsoCode, "LongIsoCode");
			columnMap.Add(CountryProperty.Enabled, "Enabled");

			return columnMap;
		}
		#endregion
	}
}
