/*
 * Stores, reads and deletes tax classes in the database for TaxClass, which calls Save from both
 * Add and Update, and calls Delete only after IsUsed reports no tax rates. Save, Delete, IsUsed
 * and GetTaxClassList each open a fresh connection through the inherited Connection field and run
 * one stored procedure or criteria-built query. If commerce is disabled, none of them touches the
 * database and each returns a neutral value. AddList is the bulk path: it numbers the classes
 * itself, buffers them in a DataTable and sends them with SqlBulkCopy in batches.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.Common;
using System.Data.SqlClient;
using Jallavik.Cms.Commerce.Data;
using Jallavik.Cms.Common;
using Jallavik.Cms;

namespace Jallavik.Cms.Commerce
{
    internal class TaxClassDal : CommerceDal
    {
        #region Variables

        /// <summary>
        /// Buffer of rows waiting for the next bulk write. InitializeTableStructure creates it, and
        /// WriteToDatabase empties it after each flush.
        /// </summary>
        protected DataTable dataTable;
        /// <summary>
        /// Counts only the rows buffered since the last flush, not the total written.
        /// </summary>
        protected int recordCount;
        /// <summary>
        /// Maximum number of rows buffered before AddList forces a bulk write.
        /// </summary>
        protected int commitBatchSize = 10000;

        #endregion

        #region Constructors

        public TaxClassDal(EkRequestInformation requestInformation) : base(requestInformation) { }

        #endregion

        #region BulkCopy

        private void InitializeTableStructure()
        {
            // Column order matters: PopulateDataTable writes by index, and SqlBulkCopy without
            // column mappings matches columns by ordinal position.
            this.dataTable = new DataTable(Table_TaxClass);
            this.dataTable.Columns.Add("TaxClassId", typeof(long));
            this.dataTable.Columns.Add("Name", typeof(string));
        }

        private void PopulateDataTable(TaxClassData taxClass)
        {
            DataRow dataRow = this.dataTable.NewRow();
            dataRow[0] = taxClass.Id;
            dataRow[1] = taxClass.Name;
            this.dataTable.Rows.Add(dataRow);
            this.recordCount++;
        }

        private void WriteToDatabase()
        {
            // Assigns the shared Connection field. It is disposed when the using block ends, even
            // if the copy throws.
            using (this.Connection = this.GetInitializedDBConnection())
            {
                
                // With no BatchSize set, each WriteToServer call is one batch in its own internal
                // transaction. A failed flush rolls back only its own rows, while earlier flushes
                // stay committed.
                SqlBulkCopy bulkCopy = new SqlBulkCopy(Connection as SqlConnection, SqlBulkCopyOptions.FireTriggers | SqlBulkCopyOptions.UseInternalTransaction | SqlBulkCopyOptions.TableLock, null);
                bulkCopy.DestinationTableName = Table_TaxClass;

                this.Connection.Open();

                bulkCopy.WriteToServer(dataTable);

                this.Connection.Close();
                

            }

            //reinitialize DataTable
            this.dataTable.Clear();
            // Clear removes the rows but keeps the columns, so AddList can keep buffering without
            // calling InitializeTableStructure again.
            this.recordCount = 0;
        }

        /// <summary>
        /// Sets the TaxClass Ids explicitly.
        /// </summary>
        /// <param name="taxClassList">The TaxClasses to write.</param>
        public void AddList(List<TaxClassData> taxClassList)
        {
            // IDs always start at 0 and overwrite whatever Id each object carried, so the caller's
            // objects are changed in place.
            long startingTaxClassId = 0;
            this.InitializeTableStructure();

            foreach (TaxClassData taxClass in taxClassList)
            {
                taxClass.Id = startingTaxClassId;
                this.PopulateDataTable(taxClass);
                
                // With 25,000 classes, flushes happen after IDs 0–9999 and 10000–19999, because
                // the count resets to 0 after each flush. The last 5,000 rows are written after
                // the loop.
                if (this.recordCount >= this.commitBatchSize)
                {
                    this.WriteToDatabase();
                }

                ++startingTaxClassId;
            }

            // An empty list writes nothing, though the table structure is still created.
            if (this.recordCount > 0)
            {
                this.WriteToDatabase();
            }
        }

        #endregion

        #region Save

        /// <summary>
        /// Saves a TaxClass.
        /// </summary>
        /// <param name="taxClassData">The TaxClass data to save.</param>
        /// <returns>The TaxClass ID.</returns>
        public long Save(TaxClassData taxClassData)
        {
            // When commerce is disabled, returns 0 and leaves taxClassData.Id unchanged.
            if (!this.IsCommerceEnabled())
            {
                return 0;
            }

            try
            {
                    using (this.Connection = this.GetInitializedDBConnection())
                    {
                        using (this.Command = this.GetInitializedDBCommand(this.Connection))
                        {
                            this.Command.Connection = this.Connection;
                            this.Command.CommandText = Proc_TaxClass_Save;
                            this.Command.CommandType = CommandType.StoredProcedure;
                            this.Command.Parameters.Add(this.InParameter("taxClassId", taxClassData.Id, DbType.Int64, 8));
                            this.Command.Parameters.Add(this.InParameter("name", taxClassData.Name, DbType.String, 50));
                            this.Connection.Open();
                            // The procedure's scalar result becomes the stored Id. TaxClass.Add
                            // and Update then assign the same value again from the return.
                            taxClassData.Id = EkFunctions.ReadDbLong(this.Command.ExecuteScalar());
                        }       
                        
                    }
            }
            catch (Exception ex) 
            {
                // Every exception is logged and rethrown with its original stack.
                EkException.LogException(ex);
                throw;
            }

            return taxClassData.Id; 
        }

        #endregion

        #region Delete

        /// <summary>
        /// Deletes a TaxClass.
        /// </summary>
        /// <param name="id">ID of the TaxClass.</param>
        public void Delete(long id)
        {
            // When commerce is disabled, does nothing and raises no error.
            if (!this.IsCommerceEnabled())
            {
                return;
            }

            try
            {
                    using (this.Connection = this.GetInitializedDBConnection())
                    {
                        using (this.Command = this.GetInitializedDBCommand(this.Connection))
                        {
                            this.Command.Connection = this.Connection;
                            this.Command.CommandText = Proc_TaxClass_Delete;
                            this.Command.CommandType = CommandType.StoredProcedure;
                            this.Command.Parameters.Add(this.InParameter("taxClassId", id, DbType.Int64, 8));
                            this.Connection.Open();
                            this.Command.ExecuteNonQuery();
                        }
                    }
            }
            catch (SqlException ex)
            {
                // Only SqlException is wrapped with the deleting error message. Other exceptions
                // propagate unchanged.
                EkException.ThrowException(new ApplicationException(Errors.TaxClass_ErrorDeleting, ex));
            }
        }

        #endregion

        #region IsUsed

        /// <summary>
        /// Checks to see if the specified TaxClass has associated TaxRates.
        /// </summary>
        /// <param name="id">ID of the TaxClass.</param>
        /// <returns>True if this TaxClass is used by any TaxRates.</returns>
        public bool IsUsed(long id)
        {
            bool isUsed = false;

            // When commerce is disabled, reports the class as unused, which lets TaxClass.Delete
            // proceed to Delete, itself a no-op in that state.
            if (!this.IsCommerceEnabled())
            {
                return false;
            }

            try
            {
                    using (this.Connection = this.GetInitializedDBConnection())
                    {
                        using (this.Command = this.GetInitializedDBCommand(this.Connection))
                        {
                            this.Command.Connection = this.Connection;
                            this.Command.CommandText = Proc_TaxClass_IsUsed;
                            this.Command.CommandType = CommandType.StoredProcedure;
                            // This procedure takes the parameter name taxclass, unlike taxClassId
                            // in Save and Delete.
                            this.Command.Parameters.Add(this.InParameter("taxclass", id, DbType.Int64, 8));
                            this.Connection.Open();
                            // Any positive count means at least one tax rate refers to the class.
                            // Zero or a null result reads as unused.
                            isUsed = EkFunctions.ReadDbLong(this.Command.ExecuteScalar()) > 0;
                        }
                    }

            }
            catch (SqlException ex)
            {
                EkException.LogException(ex);
                throw;
            }

            return isUsed;
        }

        #endregion

        #region GetTaxClassList

        /// <summary>
        /// Gets a list of TaxClasses.
        /// </summary>
        /// <param name="criteria">Filters and sorts the list.</param>
        /// <returns>The list of TaxClasses.</returns>
        public List<TaxClassData> GetTaxClassList(Criteria<TaxClassProperty> criteria)
        {
            if (!this.IsCommerceEnabled())
            {
                // When commerce is disabled, returns an empty list and leaves criteria.PagingInfo
                // untouched.
                return new List<TaxClassData>();
            }

            List<TaxClassData> taxClassList = new List<TaxClassData>();
            Dictionary<TaxClassProperty, string> columnMap = this.GetColumnMap();

            try
            {                                    
                using (this.Connection = this.GetInitializedDBConnection())
                {
                    using (DbCommand command = this.GetInitializedDBCommand(this.Connection))
                    {
                        // The criteria fills in the command's text and parameters, translating its
                        // properties to columns through columnMap.
                        criteria.PopulateCommand(command, columnMap, Table_TaxClass);
                        this.Connection.Open();
                        
                        // CloseConnection closes the connection as soon as the reader is disposed.
                        using (DbDataReader reader = command.ExecuteReader(CommandBehavior.CloseConnection))
                        {
                            while (reader.Read())
                            {
                                taxClassList.Add(this.GetTaxClassFromReader(reader));
                            }
                            // The second result set holds one row whose first column, read as
                            // Int32, is the total match count. This fills PagingInfo.TotalRecords,
                            // independent of how many rows the page returned.
                            reader.NextResult();
                            reader.Read();
                            criteria.PagingInfo.TotalRecords = reader.GetInt32(0);
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                // Any failure here is wrapped with the retrieving error message, including a
                // missing second result set.
                EkException.ThrowException(new ApplicationException(Errors.TaxClass_ErrorRetrieving, ex));
            }

            return taxClassList;
        }

        #endregion

        #region Helpers

        private TaxClassData GetTaxClassFromReader(DbDataReader reader)
        {
            // Columns are read by name, so column order in the query does not matter here.
            return new TaxClassData()
            {
                Id = EkFunctions.ReadDbLong(reader["TaxClassId"]),
                Name = EkFunctions.ReadDbString(reader["Name"])
            };
        }

        private Dictionary<TaxClassProperty, string> GetColumnMap()
        {
            // Only TaxClassId and Name are mapped to columns for filtering and sorting.
            Dictionary<TaxClassProperty, string> columnMap = new Dictionary<TaxClassProperty, string>();
            columnMap[TaxClassProperty.TaxClassId] = "TaxClassId";
            columnMap[TaxClassProperty.Name] = "Name";

            return columnMap;
        }

        #endregion
    }
}
