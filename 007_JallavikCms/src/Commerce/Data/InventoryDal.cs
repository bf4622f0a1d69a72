/*
 * Reads and writes per-entry inventory figures for catalog entries: units in stock, units on order
 * and reorder level. GetList builds a paged text query from a format template. The criteria object
 * supplies the WHERE and ORDER BY fragments, and a second result set gives the total row count.
 * GetInventory and SaveInventory run stored procedures for one entry at a time. Both read paths
 * map rows through GetInventoryFromReader, so the columns selected by the list template and those
 * returned by the single-entry procedure must carry the names it reads. Failures in the three
 * public methods are passed to EkException.ThrowException.
 */
#region Using

using System;
using System.Collections.Generic;
using System.Data.Common;
using Jallavik.Cms.Common;
using Jallavik.Cms.DataIO;

#endregion

namespace Jallavik.Cms.Commerce.Data
{
    #region Class: InventoryDal

    /// <summary>
    /// Data Access Layer for Inventory.
    /// </summary>
    public class InventoryDal : CommerceDal
    {
        #region Fields

        #region Stored Procedures

        /// <summary>
        /// Names of the stored procedures this class hands to GetInitializedDBCommand.
        /// </summary>
        private const string Proc_GetInventory = "ecom_getinventory";
        private const string Proc_SaveInventory = "ecom_saveinventory";
        private const string Proc_SetStockLevel = "ecom_SetStockLevel";

        #endregion

        #endregion

        #region Constructor

        /// <summary>
        /// Required constructor for base class.
        /// </summary>
        /// <param name="requestInformation">Jallavik.Cms.Common.EkRequestInformation</param>
        public InventoryDal(Jallavik.Cms.Common.EkRequestInformation requestInformation)
            : base(requestInformation)
        {
        }

        #endregion
        
        #region Properties

        /// <summary>
        /// Exposes the base class's m_objRI request context to subclasses;
        /// GetInventoryListSqlString also reads its ContentLanguage directly.
        /// </summary>
        protected EkRequestInformation RequestInformation
        {
            get { return m_objRI; }
        }

        #endregion

        #region Methods

        /// <summary>
        /// Gets a list of products' inventory based on an Jallavik.Cms.Common.Criteria object
        /// </summary>
        /// <param name="criteria">Jallavik.Cms.Common.Criteria</param>
        /// <returns>A list of Jallavik.CMS.Commerce.Data.Inventory</returns>
        public List<InventoryData> GetList(Criteria<InventoryProperty> criteria)
        {
            // An empty list, not null, is returned when commerce is disabled, so callers can
            // iterate the result without a null check.
            List<InventoryData> results = new List<InventoryData>();

            if (!IsCommerceEnabled())
                return results;
            try
            {
                // Get Sql Query
                string entryListSqlString = this.GetInventoryListSqlString(Table_Inventroy);
                string whereClause = string.Empty;
                string sortOrder = string.Empty;
               
               
                // Open DB Connection
                using (Connection = GetInitializedDBConnection())
                {
                    using (DbCommand command = GetInitializedDBCommand(Connection))
                    {
                        // GenerateSql adds any filter parameters to the command and returns the
                        // WHERE and ORDER BY bodies without their keywords, using the column map
                        // to turn InventoryProperty values into column names.
                        criteria.GenerateSql(command, GetInventoryColumnMap(), out whereClause, out sortOrder);

                        // An empty filter leaves {3} blank, so both the page query and the count
                        // query cover every inventory row in the current language.
                        if (whereClause.Length > 0)
                            whereClause = " WHERE " + whereClause;

                        // The sort text goes inside ROW_NUMBER() OVER(...), which must have an
                        // ordering, so EntryId is the fallback when the criteria gives no sort.
                        if (sortOrder.Length > 0)
                            sortOrder = " ORDER BY " + sortOrder;
                        else
                            sortOrder = " ORDER BY EntryId ";

                        // Set Paging Parameters
                        int startRow = criteria.PagingInfo.StartRow;
                        // Rows are numbered from 1; for example, StartRow 11 and EndRow 20 keep
                        // rows 11 to 20, and TOP {1} stops the inner query after 20 rows.
                        int endRow = criteria.PagingInfo.EndRow;

                        command.CommandType = System.Data.CommandType.Text;
                        // Placeholders are {0} start row, {1} end row (used both as TOP and as the
                        // upper bound), {2} the ORDER BY clause, and {3} the WHERE clause shared
                        // by the page and count statements.
                        command.CommandText = string.Format(entryListSqlString, startRow, endRow, sortOrder, whereClause);
                        Connection.Open();
                        // CloseConnection makes disposing the reader close the connection opened
                        // just above.
                        using (DbDataReader datareader = command.ExecuteReader(System.Data.CommandBehavior.CloseConnection))
                        {
                            while (datareader.Read())
                            {
                                InventoryData entry = GetInventoryFromReader(datareader);
                                results.Add(entry);
                            }
                            // The template runs two statements; the second result set has one row
                            // whose first column is the number of matching rows, ignoring paging.
                            datareader.NextResult();
                            datareader.Read();
                            criteria.PagingInfo.TotalRecords = datareader.GetInt32(0);
                        }
                    }
                }
            }
           
            catch (Exception e)
            {
                EkException.ThrowException(e);
            }
            return (results);
        }

        /// <summary>
        /// Gets an Inventory data based on id
        /// </summary>
        /// <param name="entryId">long</param>
        /// <returns>Jallavik.CMS.Commerce.Data.Inventory</returns>
        public InventoryData GetInventory(long entryId)
        {
            // When no row is found, the caller gets a new InventoryData with just EntryId assigned
            // rather than null.
            InventoryData results = new InventoryData();
            results.EntryId = entryId;

            try
            {
                // Open DB Connection
                using (DbConnection connection = GetInitializedDBConnection())
                {
                    using (DbCommand command = GetInitializedDBCommand(connection, Proc_GetInventory))
                    {
                        // Add Parameters
                        command.Parameters.Add(InParameter("entryid", entryId, System.Data.DbType.Int64, 8));

                        // Open Connection
                        connection.Open();

                        // Execute
                        using (DbDataReader datareader = command.ExecuteReader())
                        {
                            // Only the first row is mapped; any further rows are ignored.
                            if (datareader.Read())
                            {
                                results = GetInventoryFromReader(datareader);
                            }
                        }
                    }
                }
            }
            catch (Exception e)
            {
                EkException.ThrowException(e);
            }

            return results;
        }

        /// <summary>
        /// Sends the entry id and its three counts to the save procedure; nothing is read back, so
        /// the passed object is left unchanged.
        /// </summary>
        public void SaveInventory(InventoryData inventory)
        {
            try
            {
                // Open DB Connection
                using (DbConnection connection = GetInitializedDBConnection())
                {
                    using (DbCommand command = GetInitializedDBCommand(connection, Proc_SaveInventory))
                    {
                        // Add Parameters
                        command.Parameters.Add(InParameter("entryid", inventory.EntryId, System.Data.DbType.Int64, 8));
                        command.Parameters.Add(InParameter("unitsInStock", inventory.UnitsInStock, System.Data.DbType.Int32, 4));
                        command.Parameters.Add(InParameter("unitsOnOrder", inventory.UnitsOnOrder, System.Data.DbType.Int32, 4));
                        command.Parameters.Add(InParameter("reorderLevel", inventory.ReorderLevel, System.Data.DbType.Int32, 4));
                       

                        // Open Connection
                        connection.Open();

                        // Execute
                        command.ExecuteNonQuery();
                    }
                }
            }
            catch (Exception ex)
            {
                EkException.ThrowException(ex);
            }
        }

        /// <summary>
        /// Columns are looked up by name, so the reader must expose entryId, content_title, Type,
        /// reorderLevel, unitsInStock, unitsOnOrder and inventory_disabled. The Type cast is an
        /// unboxing cast, so the stored value must box to the enum's underlying type, and the
        /// Convert calls throw on DBNull.
        /// </summary>
        private InventoryData GetInventoryFromReader(System.Data.Common.DbDataReader reader)
        {
            InventoryData User = new InventoryData()
            {
                EntryId = Convert.ToInt64(reader["entryId"]),
                EntryTitle = reader["content_title"].ToString(),
                EntryType = (EkEnumeration.CatalogEntryType)reader["Type"],
                ReorderLevel = Convert.ToInt32(reader["reorderLevel"]),
                UnitsInStock = Convert.ToInt32(reader["unitsInStock"]),
                UnitsOnOrder = Convert.ToInt32(reader["unitsOnOrder"]),
                DisableEntryInventoryManagement = Convert.ToBoolean(reader["inventory_disabled"])
            };

            return User;
        }
        /// <summary>
        /// Returns a format template, not final SQL: the table name and the request's content
        /// language are concatenated in here, while GetList fills the paging and filter
        /// placeholders with string.Format. Both statements join inventory to catalog_entry_tbl and
        /// to content in that language, so entries without content in it are left out of the page
        /// and the count alike.
        /// </summary>
        private string GetInventoryListSqlString(string tableName)
        {
            string entryListSqlString = @"select * from(
                  select top {1} Row_Number() over({2})as row,
                  i.EntryId,i.ReorderLevel,i.UnitsInStock,i.UnitsOnOrder,e.inventory_disabled,e.type,c.content_title 
                  from " + tableName + @" i inner join catalog_entry_tbl e
                  on e.entry_id = i.EntryId  inner join content c on i.EntryId = c.content_id and c.content_language = " + m_objRI.ContentLanguage + @"
                  {3})as EntryRownumbers
                  where (row >= {0} and row <= {1})
                  select count(*) from " + tableName + @" i inner join catalog_entry_tbl e
                  on e.entry_id = i.EntryId  inner join content c on i.EntryId = c.content_id and c.content_language = " + m_objRI.ContentLanguage + @" {3}";
            
            return entryListSqlString;
        }
        #endregion
    }

    #endregion Class: Inventory
}
