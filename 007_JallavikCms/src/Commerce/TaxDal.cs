// ReSharper disable CheckNamespace
namespace Jallavik.Cms.Commerce
{
    using System;
    using System.Collections.Generic;
    using System.Data;
    using System.Data.Common;
    using System.Data.SqlClient;

    using Jallavik.Cms.Commerce.Data;
    using Jallavik.Cms.Common;
    using Jallavik.Cms.Content;

    /// <summary>
    /// Reads and writes tax rates through stored procedures and a view. Each call opens its own
    /// connection and disposes it. Save, the delete methods, GetTaxRateList and
    /// GetApplicableTaxRateList return a neutral value (0, an empty list, or nothing) when
    /// IsCommerceEnabled() is false. GetPostalCodeId runs without that check.
    /// </summary>
    internal class TaxDal : CommerceDal
    {
        #region Private Constants
        /// <summary>
        /// Used only by Save, to get a new id from GetTableMaxID before the save procedure runs.
        /// </summary>
        private const string Table_TaxRate = "tax_rate_tbl";
        /// <summary>
        /// The query source for GetTaxRateList. Its column names are the values listed in
        /// GetColumnMap.
        /// </summary>
        private const string View_TaxTypeRate = "view_TaxTypeRate";

        private const string Proc_SaveTaxRate = "ecom_SaveTaxRate";
        private const string Proc_DeleteTaxRate = "ecom_DeleteTaxRate";
        private const string Proc_GetApplicableTaxes = "ecom_GetApplicableTaxRateList";
        private const string Proc_GetPostalCodeId = "ecom_GetPostalCodeId";
        #endregion

        #region Constructor
        /// <summary>
        /// Initializes a new instance of the <see cref="TaxDal"/> class
        /// </summary>
        /// <param name="requestInformation">The <see cref="EkRequestInformation"/> for the current request</param>
        public TaxDal(EkRequestInformation requestInformation) : base(requestInformation) { }
        #endregion

        #region Public Methods
        /// <summary>
        /// Saves a <see cref="TaxRateData"/> object to the database
        /// </summary>
        /// <typeparam name="T">A type derived from <see cref="TaxRateData"/></typeparam>
        /// <param name="taxRateData">The <see cref="TaxRateData"/> to save</param>
        /// <returns>The ID of the saved <see cref="TaxRateData"/></returns>
        public long Save<T>(T taxRateData) where T : TaxRateData
        {
            // When commerce is disabled the caller gets 0 and the object's Id is left unchanged,
            // so a new rate keeps Id 0.
            if (!IsCommerceEnabled()) return 0;

            try
            {
                // An Id of 0 marks a new rate. It takes an id from GetTableMaxID before the
                // procedure call, so the same procedure handles both new and existing rates. If
                // the call then fails, the object still carries the newly assigned id.
                if (taxRateData.Id == 0)
                {
                    taxRateData.Id = this.GetTableMaxID(Table_TaxRate, 1);
                }

                // Connection and Command are inherited members that are reassigned on every call.
                // The using blocks dispose them at the end of the call, so they must not be reused
                // afterwards.
                using (Connection = GetInitializedDBConnection())
                using (Command = GetInitializedDBCommand(Connection))
                {

                    Command.Connection = Connection;
                    Command.CommandText = Proc_SaveTaxRate;
                    Command.CommandType = CommandType.StoredProcedure;
                    // Parameter names must match the procedure's. All keys go as Int64 with size
                    // 8, and the rate goes as Decimal with size 8.
                    Command.Parameters.Add(InParameter("taxRateId", taxRateData.Id, DbType.Int64, 8));
                    Command.Parameters.Add(InParameter("taxClassId", taxRateData.TaxClassId, DbType.Int64, 8));
                    Command.Parameters.Add(InParameter("taxTypeId", taxRateData.TypeId, DbType.Int64, 8));
                    Command.Parameters.Add(InParameter("taxTypeItemId", taxRateData.TypeItemId, DbType.Int64, 8));
                    Command.Parameters.Add(InParameter("rate", taxRateData.Rate, DbType.Decimal, 8));

                    Connection.Open();
                    Command.ExecuteNonQuery();
                }
            }
            catch (SqlException ex)
            {
                // Only SqlException is wrapped here. Other exceptions, including any from
                // GetTableMaxID, leave the method unwrapped.
                EkException.ThrowException(new ApplicationException(Errors.TaxRate_ErrorSaving, ex));
            }

            // Returns either the id assigned above or the id the caller supplied.
            return taxRateData.Id;
        }

        /// <summary>
        /// Deletes a <see cref="TaxRateData"/> object by ID
        /// </summary>
        /// <param name="id">The ID of the <see cref="TaxRateData"/> object to delete</param>
        public void Delete(long id)
        {
            // Passes zeros for region and country, so only the rate id is set.
            Delete(id, 0, 0);
        }

        /// <summary>
        /// Deletes all <see cref="TaxRateData"/> objects by <see cref="RegionData"/> ID
        /// </summary>
        /// <param name="regionId">The ID of the <see cref="RegionData"/> object</param>
        public void DeleteByRegion(long regionId)
        {
            // Passes zeros for rate and country, so only the region id is set.
            Delete(0, regionId, 0);
        }

        /// <summary>
        /// Deletes all <see cref="TaxRateData"/> objects by <see cref="CountryData"/> ID
        /// </summary>
        /// <param name="countryId">The ID of the <see cref="CountryData"/> object</param>
        public void DeleteByCountry(int countryId)
        {
            // Passes zeros for rate and region, so only the country id is set.
            Delete(0, 0, countryId);
        }

        /// <summary>
        /// The three public delete methods share this one procedure call. They differ only in which
        /// key is non-zero. For example, DeleteByRegion(5) sends taxRateId 0, regionId 5, countryId
        /// 0.
        /// </summary>
        private void Delete(long taxRateId, long regionId, int countryId)
        {
            if (!IsCommerceEnabled()) return;

            try
            {
                using (Connection = GetInitializedDBConnection())
                using (Command = GetInitializedDBCommand(Connection))
                {
                    Command.Connection = Connection;
                    Command.CommandText = Proc_DeleteTaxRate;
                    Command.CommandType = CommandType.StoredProcedure;
                    Command.Parameters.Add(InParameter("taxRateId", taxRateId, DbType.Int64, 8));
                    Command.Parameters.Add(InParameter("regionId", regionId, DbType.Int64, 8));
                    // The country key is sent as Int32 with size 4, matching the int parameter,
                    // while the other two keys are Int64.
                    Command.Parameters.Add(InParameter("countryId", countryId, DbType.Int32, 4));

                    Connection.Open();
                    Command.ExecuteNonQuery();
                }
            }
            catch (SqlException ex)
            {
                EkException.ThrowException(new ApplicationException(Errors.TaxRate_ErrorDeleting, ex));
            }
        }

        /// <summary>
        /// Gets a list of <see cref="TaxRateData"/> objects
        /// </summary>
        /// <typeparam name="T">A type derived from <see cref="TaxRateData"/></typeparam>
        /// <param name="criteria">The criteria options to use for sorting and filtering a list of <see cref="TaxRateData"/> objects</param>
        /// <returns>A list of  <see cref="TaxRateData"/> objects</returns>
        public List<T> GetTaxRateList<T>(Criteria<TaxRateProperty> criteria) where T : TaxRateData
        {
            // Returns before touching criteria.PagingInfo, so TotalRecords keeps whatever value it
            // had.
            if (!IsCommerceEnabled()) return new List<T>();

            List<T> taxRates = new List<T>();
            // A fresh map is built on each call. It translates the TaxRateProperty values used in
            // the criteria into view column names.
            Dictionary<TaxRateProperty, string> columnMap = GetColumnMap();

            try
            {
                using (Connection = GetInitializedDBConnection())
                using (DbCommand command = GetInitializedDBCommand(Connection))
                {
                    // Fills the command's text and parameters from the criteria's filters, sorting
                    // and paging, against the tax type rate view.
                    criteria.PopulateCommand(command, columnMap, View_TaxTypeRate);
                    Connection.Open();

                    // CloseConnection makes disposing the reader also close the connection.
                    using (DbDataReader reader = command.ExecuteReader(CommandBehavior.CloseConnection))
                    {
                        while (reader.Read())
                        {
                            taxRates.Add(GetTaxRateFromReader<T>(reader));
                        }

                        // The query yields two result sets: the page of rates, then a row whose
                        // first column is the total count. If the second set has no row, GetInt32
                        // throws, and the catch below handles it.
                        reader.NextResult();
                        reader.Read();
                        criteria.PagingInfo.TotalRecords = reader.GetInt32(0);
                    }
                }
            }
            catch (Exception ex)
            {
                // Any exception is caught here, not just SqlException as in Save and Delete.
                EkException.ThrowException(new ApplicationException(Errors.TaxRate_ErrorRetrieving, ex));
            }

            return taxRates;
        }

        /// <summary>
        /// Gets a list of <see cref="TaxRateData"/> objects by address
        /// </summary>
        /// <param name="addressData">The <see cref="AddressData"/> object to seach by</param>
        /// <returns>A list of <see cref="TaxRateData"/> objects</returns>
        public List<TaxRateData> GetApplicableTaxRateList(AddressData addressData)
        {
            // Passes a tax class id of 0 to the two-argument overload.
            return GetApplicableTaxRateList(addressData, 0L);
        }

        /// <summary>
        /// Gets a list of <see cref="TaxRateData"/> objects by address and tax class ID
        /// </summary>
        /// <param name="addressData">The <see cref="AddressData"/> object to seach by</param>
        /// <param name="taxClassId">The tax class ID to search by</param>
        /// <returns>A list of <see cref="TaxRateData"/> objects</returns>
        public List<TaxRateData> GetApplicableTaxRateList(AddressData addressData, long taxClassId)
        {
            // The list is created before the check so that a disabled commerce feature returns an
            // empty list rather than null.
            List<TaxRateData> taxRates = new List<TaxRateData>();
            if (!IsCommerceEnabled()) return taxRates;

            try
            {
                using (Connection = GetInitializedDBConnection())
                using (DbCommand command = GetInitializedDBCommand(Connection))
                {
                    command.Connection = Connection;
                    command.CommandText = Proc_GetApplicableTaxes;
                    command.CommandType = CommandType.StoredProcedure;
                    // addressData.Country and addressData.Region must be non-null. A null one
                    // throws inside the try and is wrapped by the catch below.
                    command.Parameters.Add(InParameter("countryId", addressData.Country.Id, DbType.Int64, 8));
                    command.Parameters.Add(InParameter("regionId", addressData.Region.Id, DbType.Int64, 8));
                    // The postal code is sent as a string parameter of size 10.
                    command.Parameters.Add(InParameter("postalCode", addressData.PostalCode, DbType.String, 10));
                    command.Parameters.Add(InParameter("taxClassId", taxClassId, DbType.Int64, 8));

                    Connection.Open();

                    using (DbDataReader reader = command.ExecuteReader(CommandBehavior.CloseConnection))
                    {
                        while (reader.Read())
                        {
                            taxRates.Add(GetTaxRateFromReader<TaxRateData>(reader));
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                EkException.ThrowException(new ApplicationException(Errors.TaxRate_ErrorRetrieving, ex));
            }

            return taxRates;

        }

        /// <summary>
        /// Unlike the other methods, this one skips the commerce check and does not wrap errors: it
        /// logs any exception and rethrows it unchanged.
        /// </summary>
        public long GetPostalCodeId(string postalCode, long regionId)
        {
            long postalCodeId;

            try
            {
                using (Connection = GetInitializedDBConnection())
                using (Command = GetInitializedDBCommand(Connection))
                {
                    Command.CommandText = Proc_GetPostalCodeId;
                    Command.CommandType = CommandType.StoredProcedure;
                    Command.Parameters.Add(InParameter("postalCode", postalCode, DbType.String, 10));
                    Command.Parameters.Add(InParameter("regionId", regionId, DbType.Int64, 8));

                    Connection.Open();
                    // If the procedure returns no row, ExecuteScalar yields null and
                    // Convert.ToInt64 gives 0. A database null in the first column makes
                    // Convert.ToInt64 throw instead.
                    postalCodeId = Convert.ToInt64(Command.ExecuteScalar());
                }
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }

            return postalCodeId;
        }
        #endregion

        #region Private Methods
        /// <summary>
        /// Creates a <see cref="TaxRateData"/> object based on the DataReader
        /// </summary>
        /// <param name="reader">The <see cref="DbDataReader"/> object to serialize</param>
        /// <returns>A <see cref="TaxRateData"/> object</returns>
        private T GetTaxRateFromReader<T>(DbDataReader reader) where T : TaxRateData
        {
            // Column 4 holds the tax type id. It is read first because it decides which
            // TaxRateData subclass Tax.GetNewTaxRateData creates.
            long taxTypeId = reader.GetInt64(4);

            // If the created object is not a T, "as" gives null and the next assignment throws a
            // NullReferenceException.
            T newTaxRateData = Tax.GetNewTaxRateData(taxTypeId) as T;
            
            // Fixed column positions shared by the view and the procedure results: 0 is the rate
            // id, 1 the class id, 3 the rate, 4 the type id and 7 the type item id. Both queries
            // must keep this column order.
            newTaxRateData.Id = reader.GetInt64(0);
            newTaxRateData.TaxClassId = reader.GetInt64(1);
            newTaxRateData.Rate = reader.GetDecimal(3);
            // Reads column 4 again, this time through ReadDbWholeNumber, rather than reusing
            // taxTypeId.
            newTaxRateData.TypeId = EkFunctions.ReadDbWholeNumber(reader[4]);
            newTaxRateData.TypeItemId = reader.GetInt64(7);

            // Each type fills extra fields from its own columns: country uses 7 and 11, region
            // uses 7 and 9, and postal code uses 8 and 10.
            switch (taxTypeId)
            {
                case (long)CommerceTaxType.Country:
                    CountryTaxRateData countryTaxRate = newTaxRateData as CountryTaxRateData;
                    countryTaxRate.CountryData = new CountryData();
                    // The Int64 in column 7 is narrowed to int for the country id.
                    countryTaxRate.CountryData.Id = (int)reader.GetInt64(7);
                    countryTaxRate.CountryData.Name = reader.GetString(11);
                    break;
                case (long)CommerceTaxType.Region:
                    RegionTaxRateData regionTaxRate = newTaxRateData as RegionTaxRateData;
                    regionTaxRate.RegionData = new RegionData();
                    regionTaxRate.RegionData.Id = reader.GetInt64(7);
                    regionTaxRate.RegionData.Name = reader.GetString(9);
                    break;
                case (long)CommerceTaxType.PostalCode:
                    PostalCodeTaxRateData postalCodeTaxRate = newTaxRateData as PostalCodeTaxRateData;
                    postalCodeTaxRate.PostalCode = reader.GetString(8);
                    postalCodeTaxRate.RegionId = reader.GetInt64(10);
                    break;
                // Any other tax type keeps only the common fields set above.
                default:
                    break;
            }

            return newTaxRateData;
        }

        /// <summary>
        /// Gets column mappings for sorting and filtering
        /// </summary>
        /// <returns>Dictionary containing column name mappings</returns>
        private Dictionary<TaxRateProperty, string> GetColumnMap()
        {
            // Maps each sortable or filterable TaxRateProperty to its column name in the tax type
            // rate view. Each call returns a new dictionary.
            return new Dictionary<TaxRateProperty, string>()
            {
                { TaxRateProperty.Id, "TaxRateId" },
                { TaxRateProperty.TaxClassId, "TaxClassId" },
                { TaxRateProperty.TaxClassName, "TaxClassName" },
                { TaxRateProperty.Rate, "Rate" },
                { TaxRateProperty.TaxTypeId, "TaxTypeId" },
                { TaxRateProperty.TaxTypeName, "TaxTypeName" },
                { TaxRateProperty.TaxTypePrecedence, "TaxTypePrecedence" },
                { TaxRateProperty.TaxTypeItemId, "TaxTypeItemId" },
                { TaxRateProperty.PostalCode, "PostalCode" },
                { TaxRateProperty.RegionName, "RegionName" },
                { TaxRateProperty.RegionId, "RegionId" },
                { TaxRateProperty.CountryName, "CountryName" },
                { TaxRateProperty.CountryId, "CountryId" },
            };
        }
        #endregion
    }
}
