/*
 * Creates, updates, deletes, lists and marks as default the warehouse records of the commerce
 * module, using stored procedures and a criteria-driven view query. When commerce is disabled,
 * each method returns 0, an empty list or nothing, without touching the database. The write
 * methods either use a connection of their own or join a transaction the caller supplies, in which
 * case they run on that transaction's connection and neither open nor dispose it. GetWarehouseList
 * reads the matching rows and then a second result set holding the total count, which it stores in
 * the criteria's paging info. GetWarehouseFromReader maps one row, delegating the address columns
 * to the base class.
 */
using Jallavik.Cms.Common;
using Jallavik.Cms.Instrumentation;

using System;
using System.Collections.Generic;
using System.Data;
using System.Data.Common;
using System.Linq;

namespace Jallavik.Cms.Commerce.Data
{
    /// <summary>
    /// Each write method assigns the inherited Command member inside its using block, and the list
    /// method does the same with the inherited Connection member.
    /// </summary>
    public class WarehouseDal : CommerceDal
    {
        #region Constructor

        public WarehouseDal(EkRequestInformation requestInformation)
            : base(requestInformation)
        { }

        #endregion

        /// <summary>
        /// Adds a new warehouse to the database. 
        /// </summary>
        /// <param name="warehouseData">The warehouse to add to the database, including all settings, but not the numeric ID, since it doesn't exist yet.</param>
        /// <param name="transaction">The transaction to use for database access, or null to use a new one.</param>
        /// <returns>The new warehouse's ID.</returns>
        public long AddWarehouse(WarehouseData warehouseData, IDbTransaction transaction = null)
        {
            // When commerce is off, the method returns 0 and leaves warehouseData.Id unchanged.
            if (IsCommerceEnabled() == false)
            {
                return 0;
            }

            // True means no caller transaction was given; the method then opens and disposes its
            // own connection, and the command runs without an explicit transaction.
            bool isNewTransaction = (transaction == null);

            try
            {
	            // A using statement over null is allowed and skips disposal, so when the caller
	            // supplies a transaction its connection is left for the caller to manage.
	            using (DbConnection connection = isNewTransaction ? this.GetInitializedDBConnection() : null)
	            using (Command = GetInitializedDBCommand(isNewTransaction ? connection : transaction.Connection))
	            {
	                Command.CommandType = CommandType.StoredProcedure;
	                Command.CommandText = PROC_WAREHOUSE_CREATE;

                    // The id goes in and out: the current Id seeds the parameter, and the
                    // procedure's value is read back after execution.
                    Command.Parameters.Add(InOutParameter("warehouse_id", warehouseData.Id, DbType.Int64, 8));
                    Command.Parameters.Add(InParameter("addressname", warehouseData.Name, DbType.String, 64));
                    // warehouseData.Address and its Region and Country must be non-null, because
                    // they are dereferenced while the parameters are built.
                    Command.Parameters.Add(InParameter("line1", warehouseData.Address.AddressLine1, DbType.String, 64));
                    Command.Parameters.Add(InParameter("line2", warehouseData.Address.AddressLine2, DbType.String, 64));
                    Command.Parameters.Add(InParameter("city", warehouseData.Address.City, DbType.String, 32));
                    Command.Parameters.Add(InParameter("regionId", warehouseData.Address.Region.Id, DbType.Int64, 8));
                    Command.Parameters.Add(InParameter("postalcode", warehouseData.Address.PostalCode, DbType.String, 16));
                    Command.Parameters.Add(InParameter("countryId", warehouseData.Address.Country.Id, DbType.Int64, 8));
                    Command.Parameters.Add(InParameter("phone", warehouseData.Address.Phone, DbType.String, 32));
                    Command.Parameters.Add(InParameter("validated", warehouseData.Address.IsValidated, DbType.Boolean, 1));
                    Command.Parameters.Add(InParameter("default_warehouse", warehouseData.IsDefaultWarehouse, DbType.Boolean, 4));

                    // A caller-supplied transaction's connection must already be open, because
                    // only the method's own connection is opened here.
                    if (!isNewTransaction)
                    {
                        Command.Transaction = (DbTransaction)transaction;
                    }
                    else
                    {
                        connection.Open();
                    }

                    Command.ExecuteNonQuery();
                    // The new id is written back into the caller's warehouseData and is also the
                    // return value.
                    warehouseData.Id = EkFunctions.ReadDbLong(Command.Parameters["warehouse_id"].Value);
	            }
            }
            catch (Exception ex)
            {
                // Logged and rethrown unchanged; any caller-supplied transaction is neither
                // committed nor rolled back here, so the caller decides its outcome.
                EkException.LogException(ex);
                throw;
            }

            return warehouseData.Id;
        }

        /// <summary>
        /// Updates the warehouse.
        /// </summary>
        /// <param name="warehouseData">The warehouse to store in the DB.</param>
        /// <param name="transaction">The transaction object or null to use a new one.</param>
        public void UpdateWarehouse(WarehouseData warehouseData, IDbTransaction transaction = null)
        {
            // Does nothing when commerce is off, so no update is attempted.
            if (IsCommerceEnabled() == false)
            {
                return;
            }

            bool isNewTransaction = (transaction == null);

            try
            {
                using (DbConnection connection = isNewTransaction ? this.GetInitializedDBConnection() : null)
                using (Command = GetInitializedDBCommand(isNewTransaction ? connection : transaction.Connection))
                {
                    Command.CommandType = CommandType.StoredProcedure;
                    Command.CommandText = PROC_WAREHOUSE_UPDATE;

                    // The warehouse id selects the row and is input only; the rest of the
                    // parameter set matches AddWarehouse, so the same non-null Address, Region and
                    // Country requirement applies.
                    Command.Parameters.Add(InParameter("warehouse_id", warehouseData.Id, DbType.Int64, 8));
                    Command.Parameters.Add(InParameter("addressname", warehouseData.Name, DbType.String, 64));
                    Command.Parameters.Add(InParameter("line1", warehouseData.Address.AddressLine1, DbType.String, 64));
                    Command.Parameters.Add(InParameter("line2", warehouseData.Address.AddressLine2, DbType.String, 64));
                    Command.Parameters.Add(InParameter("city", warehouseData.Address.City, DbType.String, 32));
                    Command.Parameters.Add(InParameter("regionId", warehouseData.Address.Region.Id, DbType.Int64, 8));
                    Command.Parameters.Add(InParameter("postalcode", warehouseData.Address.PostalCode, DbType.String, 16));
                    Command.Parameters.Add(InParameter("countryId", warehouseData.Address.Country.Id, DbType.Int64, 8));
                    Command.Parameters.Add(InParameter("phone", warehouseData.Address.Phone, DbType.String, 32));
                    Command.Parameters.Add(InParameter("validated", warehouseData.Address.IsValidated, DbType.Boolean, 1));
                    Command.Parameters.Add(InParameter("default_warehouse", warehouseData.IsDefaultWarehouse, DbType.Boolean, 4));

                    if (!isNewTransaction)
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
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Deletes the record.
        /// </summary>
        /// <param name="warehouseId">The id of the warehouse to delete.</param>
        /// <param name="transaction">The transaction object or null to use a new one.</param>
        public void DeleteWarehouse(long warehouseId, IDbTransaction transaction = null)
        {
            // Does nothing when commerce is off.
            if (IsCommerceEnabled() == false)
            {
                return;
            }

            bool isNewTransaction = (transaction == null);

            try
            {
                using (DbConnection connection = isNewTransaction ? this.GetInitializedDBConnection() : null)
                using (Command = GetInitializedDBCommand(isNewTransaction ? connection : transaction.Connection))
                {
                    Command.CommandType = CommandType.StoredProcedure;
                    Command.CommandText = PROC_WAREHOUSE_DELETE;

                    // Only the id is sent; what else the procedure removes or checks is up to the
                    // procedure.
                    Command.Parameters.Add(InParameter("warehouse_id", warehouseId, DbType.Int64, 8));

                    if (!isNewTransaction)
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
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Gets the warehouse list.
        /// </summary>
        /// <param name="criteria">The criteria by which to filter.</param>
        /// <returns>The list of warehouse.</returns>
        public List<WarehouseData> GetWarehouseList(Criteria<WarehouseProperty> criteria)
        {
            // An empty list is returned when commerce is off, and in that case
            // criteria.PagingInfo.TotalRecords is not set.
            if (IsCommerceEnabled() == false)
            {
                return new List<WarehouseData>();
            }

            List<WarehouseData> addresses = new List<WarehouseData>();
            var columnMap = GetWarehouseColumnMap();

            try
            {
                // Uses the inherited Connection member rather than a local variable, and this
                // method accepts no caller transaction.
                using (Connection = this.GetInitializedDBConnection())
                {
                    using (var command = GetInitializedDBCommand(Connection))
                    {
                        // The criteria writes the command's text and parameters itself,
                        // translating WarehouseProperty filters into view columns through the
                        // column map.
                        criteria.PopulateCommand(command, columnMap, View_Warehouses);
                        Connection.Open();

                        using (DbDataReader reader = command.ExecuteReader(CommandBehavior.CloseConnection))
                        {
                            while (reader.Read())
                            {
                                addresses.Add(GetWarehouseFromReader(reader));
                            }

                            // The command must return a second result set whose first column is
                            // the total match count; if it does not, Read finds no row and
                            // GetInt32 throws.
                            reader.NextResult();
                            reader.Read();
                            // The total is stored on the caller's criteria, which is the only way
                            // the caller receives it.
                            criteria.PagingInfo.TotalRecords = reader.GetInt32(0);
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }

            return addresses;
        }

        /// <summary>
        /// Marks the given warehouse record as the default one for any new orders.
        /// </summary>
        /// <param name="warehouseId">The warehouse for which to mark as default.</param>
        /// <param name="transaction">The transaction to use for the DB operation, or null to use a new one.</param>
        public void MarkAsDefault(long warehouseId, IDbTransaction transaction = null)
        {
            // Uses the same connection-or-transaction pattern as the other write methods; any
            // effect on the previous default warehouse happens inside the procedure.
            if (IsCommerceEnabled() == false)
            {
                return;
            }

            bool isNewTransaction = (transaction == null);

            try
            {
                using (DbConnection connection = isNewTransaction ? this.GetInitializedDBConnection() : null)
                using (Command = GetInitializedDBCommand(isNewTransaction ? connection : transaction.Connection))
                {
                    Command.CommandType = CommandType.StoredProcedure;
                    Command.CommandText = PROC_WAREHOUSE_MARKASDEFAULT;

                    // The warehouse id is the only argument.
                    Command.Parameters.Add(InParameter("warehouse_id", warehouseId, DbType.Int64, 8));

                    if (!isNewTransaction)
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
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Creates a new warehouse object from the given data reader.
        /// </summary>
        /// <param name="reader">The reader to use, which should still be open, so you don't need to open it, call read, or close it yourself.</param>
        /// <returns>The populated warehouse.</returns>
        private WarehouseData GetWarehouseFromReader(DbDataReader reader)
        {
            // Reads only the reader's current row; Address comes from the base class reading the
            // same row, so the view must supply the address columns as well as the warehouse ones.
            WarehouseData result = new WarehouseData()
            {
                Id = EkFunctions.ReadDbLong(reader["warehouse_id"]),
                Name = EkFunctions.ReadDbString(reader["address_name"]),
                IsDefaultWarehouse = EkFunctions.ReadDbBool(reader["default_warehouse"], true),
                Address = this.GetAddressFromReader(reader)
            };

            return result;
        }
    }
}
