/*
 * Reads and writes tax type records for the commerce module, running two stored procedures for
 * save and delete and a criteria-built query for lists. Each public method first checks
 * IsCommerceEnabled and, when commerce is off, returns 0, nothing, or an empty list without
 * touching the database. Save and Delete open a connection and command through the inherited
 * Connection and Command members and wrap only SqlException failures. GetTaxTypeList uses a local
 * command built from a Criteria object, maps each row positionally, and writes the total record
 * count back into the caller's criteria.
 */
#region Using Directives

using Cms = Jallavik.Cms.Commerce;
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.Common;
using System.Data.SqlClient;
using Jallavik.Cms.Commerce.Data;
using Jallavik.Cms.Common;

#endregion

namespace Jallavik.Cms.Commerce
{
    /// <summary>
    /// Tax Type Data Access Layer
    /// </summary>
    internal class TaxTypeDal : CommerceDal
    {
        #region Consts

        /// <summary>
        /// Name of tax type table
        /// </summary>
        private const string Table_TaxType = "tax_type_tbl";
        /// <summary>
        /// Sproc used to save a tax type
        /// </summary>
        private const string Proc_SaveTaxType = "ecom_SaveTaxType";
        /// <summary>
        /// Sproc used to delete a tax type
        /// </summary>
        private const string Proc_DeleteTaxType = "ecom_DeleteTaxType";

        #endregion

        #region Constructor

        /// <summary>
        /// Initializes a new instance of the TaxTypeDal class.
        /// </summary>
        /// <param name="requestInformation"></param>
        public TaxTypeDal(EkRequestInformation requestInformation)
            : base(requestInformation)
        {
        }

        #endregion

        #region Public Methods

        /// <summary>
        /// Saves a tax type and returns its id.
        /// </summary>
        /// <param name="taxTypeData"></param>
        /// <returns></returns>
        public long Save(TaxTypeData taxTypeData)
        {
            // When commerce is off the data is not saved and 0 is returned in place of an id.
            if (!IsCommerceEnabled())
            {
                return 0;
            }

            try
            {
                // An Id of 0 marks a new tax type, so an id is taken from GetTableMaxID for the
                // tax type table before the procedure runs. This id is written into the caller's
                // object.
                if (taxTypeData.Id == 0)
                {
                    taxTypeData.Id = GetTableMaxID(Table_TaxType, 1);
                }
                using (Connection = GetInitializedDBConnection()) 
                {
                    using (Command = GetInitializedDBCommand(Connection)) 
                    {
                        Command.Connection = Connection;
                        Command.CommandText = Proc_SaveTaxType;
                        Command.CommandType = CommandType.StoredProcedure;
                        // Parameter names and sizes must match those the ecom_SaveTaxType
                        // procedure declares.
                        Command.Parameters.Add(InParameter("taxTypeId", taxTypeData.Id, DbType.Int64, 8));
                        Command.Parameters.Add(InParameter("name", taxTypeData.Name, DbType.String, 50));
                        Command.Parameters.Add(InParameter("precedence", taxTypeData.Precedence, DbType.Int32, 4));

                        Connection.Open();
                        Command.ExecuteNonQuery();
                    }
                }
            }
            catch (SqlException ex)
            {
                // Only SqlException is wrapped with the saving error message. Any other exception
                // propagates as it is.
                EkException.ThrowException(new ApplicationException(Errors.TaxType_ErrorSaving, ex));
            }

            // This is the id assigned above for a new record, or the caller's own id for an
            // existing one.
            return taxTypeData.Id;
        }

        /// <summary>
        /// Deletes the tax type with the given id.
        /// </summary>
        /// <param name="id"></param>
        public void Delete(long id)
        {
            // When commerce is off the call returns without deleting anything.
            if (!IsCommerceEnabled())
            {
                return;
            }
            try
            {
                using (Connection = GetInitializedDBConnection()) 
                {
                    using (Command = GetInitializedDBCommand(Connection)) 
                    {
                        Command.Connection = Connection;
                        Command.CommandText = Proc_DeleteTaxType;
                        Command.CommandType = CommandType.StoredProcedure;
                        Command.Parameters.Add(InParameter("taxTypeId", id, DbType.Int64, 8));

                        Connection.Open();
                        Command.ExecuteNonQuery();
                    }
                }
            }
            catch (SqlException ex)
            {
                EkException.ThrowException(new ApplicationException(Errors.TaxType_ErrorDeleting, ex));
            }
        }

        /// <summary>
        /// Returns a list of tax type data based on criteria.
        /// </summary>
        /// <param name="criteria"></param>
        /// <returns></returns>
        public List<TaxTypeData> GetTaxTypeList(Criteria<TaxTypeProperty> criteria)
        {
            if (!IsCommerceEnabled())
            {
                // When commerce is off an empty list is returned, and PagingInfo.TotalRecords is
                // left unchanged.
                return new List<TaxTypeData>();
            }
            var taxTypeList = new List<TaxTypeData>();
            var columnMap = GetColumnMap();

            try
            {
                using (Connection = GetInitializedDBConnection()) 
                {
                    // This uses a local DbCommand, not the inherited Command member that Save and
                    // Delete use.
                    using (DbCommand command = GetInitializedDBCommand(Connection)) 
                    {
                        // PopulateCommand builds the query from the criteria's filters and paging,
                        // using the column map to turn each property into a column of
                        // tax_type_tbl.
                        criteria.PopulateCommand(command, columnMap, Table_TaxType);
                        Connection.Open();

                        // CloseConnection makes disposing the reader close the connection as well.
                        using (var reader = command.ExecuteReader(CommandBehavior.CloseConnection))
                        {
                            while (reader.Read())
                            {
                                taxTypeList.Add(GetTaxTypeFromReader(reader));
                            }

                            // The query returns a second result set holding a single count. Its
                            // first column is stored in the criteria's PagingInfo, so the caller
                            // can read the total number of records, not just those on this page.
                            reader.NextResult();
                            reader.Read();
                            criteria.PagingInfo.TotalRecords = reader.GetInt32(0);
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                // Unlike Save and Delete, this catches every exception, including ones from
                // PopulateCommand and the reader, and wraps it with the retrieving error message.
                EkException.ThrowException(new ApplicationException(Errors.TaxType_ErrorRetrieving, ex));
            }

            return taxTypeList;
        }

        #endregion

        #region Private Methods

        /// <summary>
        /// Returns a tax type from the database reader
        /// </summary>
        /// <param name="reader"></param>
        /// <returns></returns>
        private TaxTypeData GetTaxTypeFromReader(DbDataReader reader)
        {
            // Columns are read by position, so the query must return Id, Name and Precedence in
            // that order. A null Name makes GetString throw.
            return new TaxTypeData
            {
                Id = reader.GetInt64(0),
                Name = reader.GetString(1),
                Precedence = reader.GetInt32(2),
            };
        }

        /// <summary>
        /// Returns a dictionary mapping the tax type properties to database columns.
        /// </summary>
        /// <returns></returns>
        private Dictionary<TaxTypeProperty, string> GetColumnMap()
        {
            // Only these three properties map to columns. Criteria that filter or sort on a
            // TaxTypeProperty must use one of them.
            return new Dictionary<TaxTypeProperty, string>
            {
                {TaxTypeProperty.TaxTypeId, "TaxTypeId"},
                {TaxTypeProperty.Name, "Name"},
                {TaxTypeProperty.Precedence, "Precedence"},
            };
        }

        #endregion
    }
}
