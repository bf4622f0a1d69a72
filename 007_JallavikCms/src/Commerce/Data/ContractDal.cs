/*
 * Runs create, update, delete and filtered-list operations for contract records against the
 * database, mapping each contract's id and name to procedure parameters or result columns. The
 * three write methods follow one pattern: with no transaction they create, open and dispose their
 * own connection, and with one they run on its connection and enlist the command in it. Every
 * write assigns the inherited Command property before use, and the list query assigns the
 * inherited Connection. GetContractList uses GetContractColumnMap to turn filter properties into
 * column names and GetContractFromReader to build each row.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.Common;
using Jallavik.Cms.Common;

namespace Jallavik.Cms.Commerce.Data
{

    public class ContractDal : CommerceDal
    {
        public ContractDal(EkRequestInformation requestInformation) : base(requestInformation)
        {
        }

        /// <summary>
        /// Adds a contract to the database.
        /// </summary>
        /// <param name="contract">The contract to add</param>
        /// <param name="transaction">Optional DB transaction</param>
        /// <returns>The new contractId</returns>
        public long AddContract(ContractData contract, IDbTransaction transaction = null)
        {
            // A null transaction means this method owns the connection; otherwise it borrows
            // transaction.Connection, which must already be open, and leaves it open for the
            // caller to commit or roll back.
            bool startedTransaction = (transaction == null);
            try
            {
                // A using block over null is legal in C#, so when the caller supplies the
                // transaction nothing is disposed here.
                using(var connection = (startedTransaction) ? GetInitializedDBConnection() : null)
                {
                    using (Command = GetInitializedDBCommand((startedTransaction) ? connection : transaction.Connection, Proc_Contract_Create))
                    {
                        // contractId is an output parameter: the procedure writes the new id into
                        // it, and that value is read back after ExecuteNonQuery.
                        Command.Parameters.Add(OutParameter("contractId", contract.Id, DbType.Int64, 8));
                        Command.Parameters.Add(InParameter("contractName", contract.Name, DbType.String, 50));
                        // Enlisting the command in the caller's transaction makes this insert
                        // commit or roll back together with the caller's other work.
                        if (!startedTransaction)
                        {
                            Command.Transaction = (DbTransaction)transaction;
                        }
                        else
                        {
                            connection.Open();
                        }

                        Command.ExecuteNonQuery();

                        // Overwriting contract.Id keeps the caller's object and the returned id in
                        // step; 0 is the fallback value handed to ReadDbLong.
                        contract.Id = EkFunctions.ReadDbLong(Command.Parameters["contractId"].Value, 0);
                    }
                }
            }
            catch (Exception ex)
            {
                // The exception is logged, then rethrown with a bare throw so the original stack
                // trace reaches the caller unchanged.
                EkException.LogException(ex);
                throw;
            }

            return contract.Id;
        }

        /// <summary>
        /// Updates a contract in the db
        /// </summary>
        /// <param name="contract">The contract to update</param>
        /// <param name="transaction">Optional transaction</param>
        public void UpdateContract(ContractData contract, IDbTransaction transaction = null)
        {
            bool startedTransaction = (transaction == null);

            try
            {
                using (var connection = (startedTransaction) ? GetInitializedDBConnection() : null)
                {
                    using (Command = GetInitializedDBCommand((startedTransaction) ? connection : transaction.Connection, Proc_Contract_Update))
                    {
                        // Unlike AddContract, contractId is an input here and selects the row
                        // whose name is replaced.
                        Command.Parameters.Add(InParameter("contractId", contract.Id, DbType.Int64, 8));
                        Command.Parameters.Add(InParameter("contractName", contract.Name, DbType.String, 50));
                        // Same ownership rule as AddContract: either join the supplied transaction
                        // or open the connection created above.
                        if (!startedTransaction)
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
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Deletes a contract from the DB
        /// </summary>
        /// <param name="contractId">The contractId to delete</param>
        /// <param name="transaction">Optional transaction</param>
        public void DeleteContract(long contractId, IDbTransaction transaction = null)
        {
            bool startedTransaction = (transaction == null);

            try
            {
                using (var connection = (startedTransaction) ? GetInitializedDBConnection() : null)
                {
                    using (Command = GetInitializedDBCommand((startedTransaction) ? connection : transaction.Connection, Proc_Contract_Delete))
                    {
                        // Only the id is needed to pick the row to delete.
                        Command.Parameters.Add(InParameter("contractId", contractId, DbType.Int64, 8));

                        if (!startedTransaction)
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
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Gets contracts from the database
        /// </summary>
        /// <param name="criteria">The criteria to filter the results on</param>
        /// <returns>A list of contracts</returns>
        public List<ContractData> GetContractList(Criteria<ContractProperty> criteria)
        {
            //used to convert from the enum ContractProperty to the DB column name
            var columnMap = GetContractColumnMap();

            var list = new List<ContractData>();

            try
            {
                // The new connection is stored in the inherited Connection property and also held
                // in myConnection, so the using block disposes it when the method ends.
                using (var myConnection = (Connection = GetInitializedDBConnection()))
                {
                    //sql command with param variables set
                    using (var myCommand = GetInitializedDBCommand(Connection))
                    {
                        // The criteria object writes the query into the command, using columnMap
                        // to translate its property filters into column names of Table_Contract.
                        criteria.PopulateCommand(myCommand, columnMap, Table_Contract);

                        Connection.Open();

                        // CloseConnection closes the connection as soon as the reader is disposed,
                        // even before the outer using ends.
                        using (var myreader = myCommand.ExecuteReader(CommandBehavior.CloseConnection))
                        {
                            while (myreader.Read())
                            {
                                list.Add(GetContractFromReader(myreader));
                            }

                            //retrieve the total count
                            myreader.NextResult();
                            // The query returns a second result set with a single row whose first
                            // column is the total number of matches across all pages; it is stored
                            // on criteria.PagingInfo so the caller gets it along with this page.
                            myreader.Read();
                            criteria.PagingInfo.TotalRecords = myreader.GetInt32(0);
                        }
                    }
                }

            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }

            return list;
        }

        /// <summary>
        /// Translates the DB result set to a ContractData instance
        /// </summary>
        /// <param name="reader">The result set to translate</param>
        /// <returns>The contract</returns>
        private ContractData GetContractFromReader(DbDataReader reader)
        {
            // Reads the ContractId and Name columns by name, so any query feeding this method must
            // return both columns.
            return new ContractData
                {
                    Id = EkFunctions.ReadDbLong(reader["ContractId"], 0),
                    Name = EkFunctions.ReadDbString((reader["Name"])),
                };
        }

        /// <summary>
        /// Used to map Criteria.Property enums to the corresponding DB column name
        /// </summary>
        /// <returns>The column mapping</returns>
        private Dictionary<ContractProperty, string> GetContractColumnMap()
        {
            // A new dictionary with two entries is built on each call, mapping the Id and Name
            // properties to their column names.
            return new Dictionary<ContractProperty, string>
                {
                    {ContractProperty.Id, "ContractId"},
                    {ContractProperty.Name, "Name"}
                };
        }
    }
}
