/*
 * Creates, updates, deletes and lists price books in the commerce database. Add, UpDate and Delete
 * each call one stored procedure and can join a caller's transaction instead of opening a
 * connection of their own. GetList builds a paged SQL text query from Criteria, reads one page of
 * rows followed by a total count, and maps each row to a PricebookData. All of these return early
 * with empty or zero results when commerce is disabled.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.Common;
using System.Data.SqlClient;
using Jallavik.Cms.Common;

namespace Jallavik.Cms.Commerce.Data
{
    public class PricebookDal : CommerceDal
    {
        public PricebookDal (EkRequestInformation requestinformation)
            : base(requestinformation)
        {
        }

        #region Properties

        /// <summary>
        /// Exposes the request information held in the base class's m_objRI field.
        /// </summary>
        private EkRequestInformation RequestInformation
        {
            get { return m_objRI; }
        }

        #endregion

        #region Add/Update/Delete

        /// <summary>
        /// Creates a price book and returns the new id, which it also stores in pricebookData.Id.
        /// It returns 0 without touching the database when commerce is disabled.
        /// </summary>
        public long Add (PricebookData pricebookData, IDbTransaction transaction = null)
        {
            if (!IsCommerceEnabled ())
            {
                return 0;
            }
            bool useExternalTransaction = (transaction != null);

            try
            {
                using (Connection = GetInitializedDBConnection ())
                {
                    // The two-argument GetInitializedDBCommand also receives the procedure name.
                    // An outside IDbTransaction's connection is cast to DbConnection, so the
                    // transaction must come from a DbConnection-based provider.
                    using (Command = GetInitializedDBCommand (useExternalTransaction ? (DbConnection)transaction.Connection : Connection, Proc_Pricebook_Create))
                    {
                        // The id is an output parameter, so the database assigns it and the value
                        // read back below replaces whatever pricebookData.Id held before.
                        Command.Parameters.Add (OutParameter ("pricebookid", pricebookData.Id, DbType.Int64, 8));

                        // The string sizes come from the current lengths, so a null Description or
                        // PricebookName throws NullReferenceException here before the command
                        // runs.
                        Command.Parameters.Add (InParameter ("description", pricebookData.Description, DbType.String, pricebookData.Description.Length));
                        Command.Parameters.Add (InParameter ("name", pricebookData.PricebookName, DbType.String, pricebookData.PricebookName.Length));
                        Command.Parameters.Add (InParameter ("isenabled", pricebookData.IsEnabled, DbType.Boolean, 2));

                        if (useExternalTransaction)
                        {
                            Command.Transaction = (DbTransaction)transaction;
                        }
                        else
                        {
                            Connection.Open ();
                        }
                        Command.ExecuteNonQuery ();
                        // Convert.ToInt64 turns the provider's boxed output value into a long.
                        pricebookData.Id = Convert.ToInt64 (Command.Parameters["pricebookid"].Value);
                    }
                }
            }
            catch (Exception ex)
            {
                EkException.LogException (ex);
                throw;
            }
            return (pricebookData.Id);
        }

        /// <summary>
        /// Overwrites the name, description and enabled flag of the price book with
        /// pricebookData.Id. The procedure is identified in the command setup, as in Add.
        /// </summary>
        public void UpDate (PricebookData pricebookData, IDbTransaction transaction = null)
        {
            if (!IsCommerceEnabled ())
            {
                return;
            }
            bool useExternalTransaction = (transaction != null);

            try
            {
                using (Connection = GetInitializedDBConnection ())
                {
                    using (Command = GetInitializedDBCommand (useExternalTransaction ? (DbConnection)transaction.Connection : Connection, Proc_Pricebook_Update))
                    {
                        Command.Parameters.Add (InParameter ("pricebookid", pricebookData.Id, DbType.Int64, 8));
                        Command.Parameters.Add (InParameter ("description", pricebookData.Description, DbType.String, pricebookData.Description.Length));
                        Command.Parameters.Add (InParameter ("name", pricebookData.PricebookName, DbType.String, pricebookData.PricebookName.Length));
                        Command.Parameters.Add (InParameter ("isenabled", pricebookData.IsEnabled, DbType.Boolean, 2));

                        if (useExternalTransaction)
                        {
                            Command.Transaction = (DbTransaction)transaction;
                        }
                        else
                        {
                            Connection.Open ();
                        }
                        Command.ExecuteNonQuery ();
                    }
                }
            }
            catch (Exception ex)
            {
                EkException.LogException (ex);
                throw;
            }
        }

        /// <summary>
        /// Deletes a price book by id, on the caller's transaction when one is given and otherwise
        /// on its own opened connection.
        /// </summary>
        public void Delete (long pricebookId, IDbTransaction transaction = null)
        {
            if (!IsCommerceEnabled ())
            {
                return;
            }
            bool useExternalTransaction = (transaction != null);

            try
            {
                using (Connection = GetInitializedDBConnection ())
                {
                    using (Command = GetInitializedDBCommand (useExternalTransaction ? (DbConnection)transaction.Connection : Connection, Proc_Pricebook_Delete))
                    {
                        Command.Parameters.Add (InParameter ("pricebookid", pricebookId, DbType.Int64, 8));

                        if (useExternalTransaction)
                        {
                            Command.Transaction = (DbTransaction)transaction;
                        }
                        else
                        {
                            Connection.Open ();
                        }
                        Command.ExecuteNonQuery ();
                    }
                }
            }
            catch (Exception ex)
            {
                EkException.LogException (ex);
                throw;
            }
        }
        #endregion
        #region Gets

        /// <summary>
        /// Returns one page of price books for the criteria and stores the total match count in
        /// criteria.PagingInfo.TotalRecords. Errors go to EkException.ThrowException instead of
        /// being logged and rethrown.
        /// </summary>
        public List<PricebookData> GetList (Criteria<PricebookProperty> criteria)
        {
            List<PricebookData> priceBookList = new List<PricebookData> ();
            if (!IsCommerceEnabled ())
            {
                return priceBookList;
            }
            try
            {
                string strSQL = GetPricebookListSQlString (Table_Pricebook);
                string whereClause = string.Empty;
                string orderBy = string.Empty;
                using (Connection = GetInitializedDBConnection ())
                {
                    using (DbCommand command = GetInitializedDBCommand (Connection))
                    {
                        // GenerateSql fills the command's parameters and returns bare WHERE and
                        // ORDER BY fragments. The keywords are prefixed here only when a fragment
                        // is non-empty.
                        criteria.GenerateSql (command, GetPricebookColumnMap (), out whereClause, out orderBy);

                        if (whereClause.Length > 0)
                        {
                            whereClause = " WHERE " + whereClause;
                        }
                        if (orderBy.Length > 0)
                        {
                            orderBy = " ORDER BY " + orderBy;
                        }
                        else
                        {
                            // With no sort in the criteria, rows are numbered by PriceBookId, so
                            // the paging stays stable.
                            orderBy = " ORDER BY PriceBookId ";
                        }
                        int StartIndex = criteria.PagingInfo.StartRow;
                        int Endindex = criteria.PagingInfo.EndRow;
                        command.CommandType = CommandType.Text;
                        // For example, StartRow 11 and EndRow 20 give "top 20", numbered by the
                        // ORDER BY, then kept where row is from 11 to 20, which is ten records.
                        command.CommandText = string.Format (strSQL, StartIndex, Endindex, orderBy, whereClause);
                        Connection.Open ();

                        using (DbDataReader reader = command.ExecuteReader (CommandBehavior.CloseConnection))
                        {
                            while (reader.Read ())
                            {
                                PricebookData priceBookData = GetPricebookfromReader (reader);
                                priceBookList.Add (priceBookData);
                            }
                            // The second statement in the text is the count query, so the next
                            // result set holds one row with the total number of matches under the
                            // same WHERE clause.
                            reader.NextResult ();
                            reader.Read ();
                            criteria.PagingInfo.TotalRecords = reader.GetInt32 (0);
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                EkException.ThrowException (ex);
            }

            return priceBookList;

        }

        /// <summary>
        /// Maps the current reader row to a PricebookData. A DBNull in PriceBookId or IsEnabled
        /// makes Convert throw, while a DBNull in Name or Description becomes an empty string
        /// through ToString.
        /// </summary>
        private PricebookData GetPricebookfromReader (DbDataReader reader)
        {
            PricebookData pricebookData = new PricebookData ()
            {
                Id = Convert.ToInt64 (reader["PriceBookId"]),
                PricebookName = reader["Name"].ToString (),
                Description = reader["Description"].ToString (),
                IsEnabled = Convert.ToBoolean (reader["IsEnabled"])
            };

            return pricebookData;
        }

        /// <summary>
        /// Returns a two-statement format string for the given table: a ROW_NUMBER page window,
        /// then a count of matching rows.
        /// </summary>
        private string GetPricebookListSQlString (string tableName)
        {
            // The ORDER BY fragment goes inside OVER(...), and the WHERE fragment is placed both
            // in the inner query and after the count, so the page and the total use the same
            // filter.
            string SQL_PAGED = @"select * from(
                  select top {1} Row_NUMBER() over ({2})as row,
                  t.PriceBookId,t.Name,t.date_created,t.date_modified,t.Description,t.IsEnabled
                  from " + tableName + @" t {3})as Pricebookrownumbers
                  where (row >= {0} and row <= {1})
                  select count(*) from " + tableName + @"{3}";

            //{0}-Start row index,{1}-End row Index,{2}-Order By and {3}-Condition

            return (SQL_PAGED);
        }
        #endregion

    }
}
