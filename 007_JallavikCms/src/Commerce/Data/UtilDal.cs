/*
 * Reads and writes credit card type and payment gateway rows, using the connection, command and
 * parameter helpers inherited from CommerceDal. The two list methods let a Criteria object fill in
 * the command from a property-to-column map. They then read a page of rows, followed by a second
 * result set that holds the total count. Single-record methods build a stored procedure command
 * with named input parameters on a new connection, which they open just before executing. Credit
 * card methods do nothing, or return empty results, when commerce is off; gateway methods skip
 * that check. Gateway user IDs and passwords pass through EkFunctions.EncodeString with true on
 * write and false on read.
 */
#region using
using System;
using System.Collections.Generic;
using System.Data.Common;
using System.Data.SqlClient;
using Jallavik.Cms.Common;
using Jallavik.Cms.DataIO;
using DataTable = System.Data.DataTable;
using DbType = System.Data.DbType;
#endregion using

namespace Jallavik.Cms.Commerce.Data
{
    /// <summary>
    /// Data access for credit card types and payment gateways.
    /// </summary>
    internal class UtilDal : CommerceDal
    {
        #region Constructors
        /// <summary>
        /// All state lives in the base class; the request information is only forwarded to it.
        /// </summary>
        public UtilDal(EkRequestInformation requestInformation) : base(requestInformation)
        {
        }
        #endregion Constructors

        #region Public Methods

        #region Credit Card Type
        /// <summary>
        /// Retrieves the data for all credit cards.
        /// </summary>
        /// <param name="criteria">Criteria for the list that will be returned.</param>
        /// <returns>CreditCardTypeData list</returns>
        public List<CreditCardTypeData> GetCreditCardList(Criteria<CreditCardTypeProperty> criteria)
        {
            // When commerce is off the caller gets an empty list, and
            // criteria.PagingInfo.TotalRecords is left as it was.
            if (!IsCommerceEnabled())
            {
                return new List<CreditCardTypeData>();
            }
            List<CreditCardTypeData> cardList = new List<CreditCardTypeData>();
            // The map gives PopulateCommand the column name for each CreditCardTypeProperty the
            // criteria may refer to.
            var columnMap = GetCreditCardColumnMap();

            try
            {
                // This assigns the inherited Connection member rather than a local, so the member
                // still refers to this disposed connection after the method returns.
                using (Connection = GetInitializedDBConnection())
                {
                    using (DbCommand cardCommand = GetInitializedDBCommand(Connection))
                    {
                        // PopulateCommand writes the command text and parameters against the
                        // credit card table. The reading below depends on that command returning
                        // the rows first and a one-value count result second.
                        criteria.PopulateCommand(cardCommand, columnMap, Table_CreditCardType);
                        Connection.Open();

                        // CloseConnection makes disposing the reader close the connection as well;
                        // the outer using then disposes it again.
                        using (DbDataReader cardReader = cardCommand.ExecuteReader(System.Data.CommandBehavior.CloseConnection))
                        {
                            while (cardReader.Read())
                            {
                                cardList.Add(GetCreditCardTypeFromReader(cardReader));
                            }

                            // This moves to the second result set. For example, with 12 matching
                            // cards and a page of 5, the first set yields 5 rows and this one
                            // holds the single value 12.
                            cardReader.NextResult();
                            cardReader.Read();
                            // TotalRecords comes from the first column of the one row read from
                            // the second result set.
                            criteria.PagingInfo.TotalRecords = cardReader.GetInt32(0);
                        }

                    }
                }
            }
            catch (Exception ex)
            {
                // Every exception type is logged and then thrown again, unlike the single-record
                // methods, which handle only SqlException.
                EkException.LogException(ex);
                throw ex;
            }
            return cardList;
        }

        /// <summary>
        /// Retrieves data for a specific credit card.
        /// </summary>
        /// <param name="creditCardTypeId">The credit card type's ID.</param>
        /// <returns>CreditCardTypeData</returns>
        public CreditCardTypeData GetCreditCardType(long creditCardTypeId)
        {
            // A disabled commerce module and an unknown ID both yield a new CreditCardTypeData
            // with default values, so the result alone cannot tell the two cases apart.
            if (!IsCommerceEnabled())
            {
                return new CreditCardTypeData();
            }
            CreditCardTypeData cardData = new CreditCardTypeData();
            DbDataReader cardReader = null;

            try
            {
                using (var dbConn = GetInitializedDBConnection())
                {
                    // Command is an inherited member; each method overwrites it here and disposes
                    // it at the end of the block.
                    using (Command = GetInitializedDBCommand(dbConn))
                    {
                        Command.CommandText = Proc_getCreditCardType;
                        Command.CommandType = System.Data.CommandType.StoredProcedure;
                        // The ID goes in as a 64-bit input parameter named cctypeid;
                        // CreateParameter receives the name, value, type, size and direction in
                        // that order.
                        Command.Parameters.Add(CreateParameter("cctypeid", creditCardTypeId, DbType.Int64, 8, System.Data.ParameterDirection.Input));

                        dbConn.Open();
                        using (cardReader = Command.ExecuteReader())
                        {
                            // Only the first row is mapped; any further rows are ignored.
                            if (cardReader.Read())
                            {
                                cardData = GetCreditCardTypeFromReader(cardReader);
                            }
                        }
                    }
                }
            }
            catch (SqlException ex)
            {
                // Only SqlException is handed to EkException.ThrowException; other exception types
                // leave the method untouched.
                EkException.ThrowException(ex);
            }
            return cardData;
        }

        /// <summary>
        /// Adds a new credit card type.
        /// </summary>
        /// <param name="creditCard">All values of the new credit card.</param>
        public void AddCreditCardType(CreditCardTypeData creditCard)
        {
            if (!IsCommerceEnabled())
            {
                return;
            }
            try
            {
                // The ID is taken from GetTableMaxID and written onto the caller's object before
                // the insert, so that object carries the same ID that is sent as cctypeid.
                creditCard.Id = GetTableMaxID(Table_CreditCardType, 1);

                using (var dbConn = GetInitializedDBConnection())
                {
                    using (Command = GetInitializedDBCommand(dbConn))
                    {
                        Command.CommandText = Proc_addCreditCardType;
                        Command.CommandType = System.Data.CommandType.StoredProcedure;
                        Command.Parameters.Add(CreateParameter("cctypeid", creditCard.Id, DbType.Int64, 8, System.Data.ParameterDirection.Input));
                        Command.Parameters.Add(CreateParameter("ccname", creditCard.Name, DbType.String, 25, System.Data.ParameterDirection.Input));
                        // The flag is stored as an int, true as 1 and false as 0;
                        // GetCreditCardTypeFromReader turns it back into a bool with
                        // Convert.ToBoolean.
                        Command.Parameters.Add(CreateParameter("accepted", creditCard.IsAccepted ? 1 : 0, DbType.Int32, 4, System.Data.ParameterDirection.Input));
                        Command.Parameters.Add(CreateParameter("ccimg", creditCard.Image, DbType.String, 500, System.Data.ParameterDirection.Input));
                        Command.Parameters.Add(CreateParameter("jsregex", creditCard.Regex, DbType.String, 50, System.Data.ParameterDirection.Input));

                        dbConn.Open();
                        Command.ExecuteNonQuery();
                    }
                }
            }
            catch (SqlException ex)
            {
                EkException.ThrowException(ex);
            }
        }

        /// <summary>
        /// Sends every field to the update procedure, keyed by the creditCard.Id the caller
        /// supplies. Unlike AddCreditCardType, it never assigns the Id itself.
        /// </summary>
        public void UpdateCreditCardType(CreditCardTypeData creditCard)
        {
            if (!IsCommerceEnabled())
            {
                return;
            }
            try
            {
                using (var dbConn = GetInitializedDBConnection())
                {
                    using (Command = GetInitializedDBCommand(dbConn))
                    {
                        Command.CommandText = Proc_updateCreditCardType;
                        Command.CommandType = System.Data.CommandType.StoredProcedure;
                        Command.Parameters.Add(CreateParameter("cctypeid", creditCard.Id, DbType.Int64, 8, System.Data.ParameterDirection.Input));
                        Command.Parameters.Add(CreateParameter("ccname", creditCard.Name, DbType.String, 25, System.Data.ParameterDirection.Input));
                        Command.Parameters.Add(CreateParameter("accepted", creditCard.IsAccepted ? 1 : 0, DbType.Int32, 4, System.Data.ParameterDirection.Input));
                        Command.Parameters.Add(CreateParameter("ccimg", creditCard.Image, DbType.String, 500, System.Data.ParameterDirection.Input));
                        Command.Parameters.Add(CreateParameter("jsregex", creditCard.Regex, DbType.String, 50, System.Data.ParameterDirection.Input));

                        dbConn.Open();
                        Command.ExecuteNonQuery();
                    }
                }
            }
            catch (SqlException ex)
            {
                EkException.ThrowException(ex);
            }
        }

        /// <summary>
        /// Deletes a specific credit card.
        /// </summary>
        /// <param name="creditCardTypeId">The credit card ID of the credit card to delete.</param>
        public void DeleteCreditCardType(long creditCardTypeId)
        {
            // When commerce is off the method returns without touching the database, so no delete
            // is attempted and no error is raised.
            if (!IsCommerceEnabled())
            {
                return;
            }
            try
            {
                using (var dbConn = GetInitializedDBConnection())
                {
                    using (Command = GetInitializedDBCommand(dbConn))
                    {
                        Command.CommandText = Proc_deleteCreditCardType;
                        Command.CommandType = System.Data.CommandType.StoredProcedure;
                        Command.Parameters.Add(CreateParameter("cctypeid", creditCardTypeId, DbType.Int64, 8, System.Data.ParameterDirection.Input));

                        dbConn.Open();
                        Command.ExecuteNonQuery();
                    }
                }
            }
            catch (SqlException ex)
            {
                EkException.ThrowException(ex);
            }
        }
        #endregion Credit Card Type

        #region Payment Gateway

        /// <summary>
        /// Works like GetCreditCardList, but against the payment gateway table and column map, and
        /// it runs whether or not commerce is enabled.
        /// </summary>
        public List<PaymentGatewayData> GetGatewayList(Criteria<PaymentGatewayProperty> criteria)
        {
            List<PaymentGatewayData> gwList = new List<PaymentGatewayData>();
            var columnMap = GetPaymentGatewayColumnMap();
            try
            {
                using (Connection = GetInitializedDBConnection())
                {
                    using (DbCommand gwCommand = GetInitializedDBCommand(Connection))
                    {
                        criteria.PopulateCommand(gwCommand, columnMap, Table_PaymentGateway);
                        Connection.Open();

                        // Disposing this reader also closes the connection, because of
                        // CloseConnection.
                        using (DbDataReader gwReader = gwCommand.ExecuteReader(System.Data.CommandBehavior.CloseConnection))
                        {
                            while (gwReader.Read())
                            {
                                gwList.Add(GetGatewayFromReader(gwReader));
                            }

                            gwReader.NextResult();
                            gwReader.Read();
                            criteria.PagingInfo.TotalRecords = gwReader.GetInt32(0);
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw ex;
            }
            return gwList;
        }

        /// <summary>
        /// Assigns a new Id, stores the gateway through the add procedure, and returns the same
        /// object it received, which now holds that Id.
        /// </summary>
        public PaymentGatewayData AddGateway(PaymentGatewayData gateway)
        {
            try
            {
                gateway.Id = GetTableMaxID(Table_PaymentGateway, 1);

                using (var dbConn = GetInitializedDBConnection())
                {
                    using (Command = GetInitializedDBCommand(dbConn))
                    {
                        Command.CommandText = Proc_addGateway;
                        Command.CommandType = System.Data.CommandType.StoredProcedure;
                        Command.Parameters.Add(CreateParameter("gwid", gateway.Id, DbType.Int64, 4, System.Data.ParameterDirection.Input));
                        Command.Parameters.Add(CreateParameter("gwname", gateway.Name, DbType.String, 150, System.Data.ParameterDirection.Input));
                        // The user ID and password go through EncodeString with true before
                        // storage; GetGatewayFromReader calls the same helper with false when
                        // reading them back.
                        Command.Parameters.Add(CreateParameter("gwuserid", EkFunctions.EncodeString(true, gateway.UserId), DbType.String, 150, System.Data.ParameterDirection.Input));
                        Command.Parameters.Add(CreateParameter("pwd", EkFunctions.EncodeString(true, gateway.Password), DbType.String, 150, System.Data.ParameterDirection.Input));
                        Command.Parameters.Add(CreateParameter("def", gateway.IsDefault ? 1 : 0, DbType.Int32, 4, System.Data.ParameterDirection.Input));
                        Command.Parameters.Add(CreateParameter("spare1", gateway.CustomFieldOne, DbType.String, 500, System.Data.ParameterDirection.Input));
                        Command.Parameters.Add(CreateParameter("spare2", gateway.CustomFieldTwo, DbType.String, 500, System.Data.ParameterDirection.Input));
                        // Both payment flags are packed into one integer in list order, credit
                        // card first and check second. GetGatewayFromReader unpacks them by the
                        // same positions, 0 and 1.
                        Command.Parameters.Add(
						InParameter("paymentOptions", EkFunctions.GetIntegerFromBooleanList(new List<bool> { gateway.AllowsCreditCardPayments, gateway.AllowsCheckPayments }), DbType.Int32, 4));
                        dbConn.Open();
                        Command.ExecuteNonQuery();
                    }
                }
            }
            catch (SqlException ex)
            {
                EkException.ThrowException(ex);
            }
            return gateway;
        }

        /// <summary>
        /// Sends every field for gateway.Id to the update procedure, using the same encoding and
        /// flag packing as AddGateway, and returns the object it received.
        /// </summary>
        public PaymentGatewayData UpdateGateway(PaymentGatewayData gateway)
        {
            try
            {
                using (var dbConn = GetInitializedDBConnection())
                {
                    using (Command = GetInitializedDBCommand(dbConn))
                    {
                        Command.CommandText = Proc_updateGateway;
                        Command.CommandType = System.Data.CommandType.StoredProcedure;
                        Command.Parameters.Add(CreateParameter("gwid", gateway.Id, DbType.Int64, 4, System.Data.ParameterDirection.Input));
                        Command.Parameters.Add(CreateParameter("gwname", gateway.Name, DbType.String, 150, System.Data.ParameterDirection.Input));
                        Command.Parameters.Add(CreateParameter("gwuserid", EkFunctions.EncodeString(true, gateway.UserId), DbType.String, 150, System.Data.ParameterDirection.Input));
                        Command.Parameters.Add(CreateParameter("pwd", EkFunctions.EncodeString(true, gateway.Password), DbType.String, 150, System.Data.ParameterDirection.Input));
                        Command.Parameters.Add(CreateParameter("def", gateway.IsDefault ? 1 : 0, DbType.Int32, 4, System.Data.ParameterDirection.Input));
                        Command.Parameters.Add(CreateParameter("spare1", gateway.CustomFieldOne, DbType.String, 500, System.Data.ParameterDirection.Input));
                        Command.Parameters.Add(CreateParameter("spare2", gateway.CustomFieldTwo, DbType.String, 500, System.Data.ParameterDirection.Input));
                        Command.Parameters.Add(
						InParameter("paymentOptions", EkFunctions.GetIntegerFromBooleanList(new List<bool>{ gateway.AllowsCreditCardPayments, gateway.AllowsCheckPayments }), DbType.Int32, 4));
                        dbConn.Open();
                        Command.ExecuteNonQuery();
                    }
                }
            }
            catch (SqlException ex)
            {
                EkException.ThrowException(ex);
            }
            return gateway;
        }

        /// <summary>
        /// Removes the gateway with the given ID through the delete procedure; no commerce check is
        /// made first.
        /// </summary>
        public void DeleteGateway(long gatewayId)
        {
            try
            {
                using (var dbConn = GetInitializedDBConnection())
                {
                    using (Command = GetInitializedDBCommand(dbConn))
                    {
                        Command.CommandText = Proc_deleteGateway;
                        Command.CommandType = System.Data.CommandType.StoredProcedure;
                        Command.Parameters.Add(CreateParameter("gwid", gatewayId, DbType.Int64, 4, System.Data.ParameterDirection.Input));

                        dbConn.Open();
                        Command.ExecuteNonQuery();
                    }
                }
            }
            catch (SqlException ex)
            {
                EkException.ThrowException(ex);
            }
        }

        #endregion

        #endregion

        #region Private Methods

        /// <summary>
        /// Maps each CreditCardTypeProperty to its column; the names match the columns read by
        /// GetCreditCardTypeFromReader.
        /// </summary>
        private Dictionary<CreditCardTypeProperty, string> GetCreditCardColumnMap()
        {
            return new Dictionary<CreditCardTypeProperty, string>
            {
                {CreditCardTypeProperty.Id, "cc_type_id"},
                {CreditCardTypeProperty.Name, "cc_name"},
                {CreditCardTypeProperty.IsAccepted, "accepted"},
                {CreditCardTypeProperty.Image, "cc_img"},
                {CreditCardTypeProperty.Regex, "js_regex"}
            };
        }

        /// <summary>
        /// Seven entries are plain columns, and two are SQL expressions so that criteria work on
        /// derived values. IsCustom becomes 1 - jallavik_supported; for example, a row with
        /// jallavik_supported = 1 gives 0, matching the negation in GetGatewayFromReader.
        /// AllowsCreditCardPayments tests the bit with value 1 in payment_options.
        /// </summary>
        private Dictionary<PaymentGatewayProperty, string> GetPaymentGatewayColumnMap()
        {
            return new Dictionary<PaymentGatewayProperty, string>
            {
                {PaymentGatewayProperty.Id,"payment_gateway_id"},
                {PaymentGatewayProperty.Name,"gw_name"},
                {PaymentGatewayProperty.IsDefault,"gw_default" },
                {PaymentGatewayProperty.UserId,"gw_userid"},
                {PaymentGatewayProperty.Password,"password"},
                {PaymentGatewayProperty.IsCustom,"(1 - jallavik_supported)"},
                {PaymentGatewayProperty.CustomFieldOne,"spare_1"},
                {PaymentGatewayProperty.CustomFieldTwo,"spare_2"},
                {PaymentGatewayProperty.AllowsCreditCardPayments,"(payment_options & 1)"},
            };
        }

        /// <summary>
        /// Reads one card row by column name; accepted is read as a whole number, and
        /// Convert.ToBoolean turns any nonzero number into true.
        /// </summary>
        private CreditCardTypeData GetCreditCardTypeFromReader(DbDataReader reader)
        {
            return new CreditCardTypeData
            {
                Id = EkFunctions.ReadDbLong(reader["cc_type_id"]),
                Name = EkFunctions.ReadDbString(reader["cc_name"]),
                IsAccepted = Convert.ToBoolean(EkFunctions.ReadDbWholeNumber(reader["accepted"])),
                Image = EkFunctions.ReadDbString(reader["cc_img"]),
                Regex = EkFunctions.ReadDbString(reader["js_regex"])
            };
        }

        /// <summary>
        /// Builds a gateway from one row by reversing the write-side conversions. The user ID and
        /// password go through EncodeString with false, and jallavik_supported is negated into
        /// IsCustom. payment_options is expanded into a bool list, read at index 0 for credit card
        /// payments and index 1 for check payments.
        /// </summary>
        private PaymentGatewayData GetGatewayFromReader(DbDataReader reader)
        {
            return new PaymentGatewayData
            {
                Id = EkFunctions.ReadDbLong(reader["payment_gateway_id"]),
                Name = EkFunctions.ReadDbString(reader["gw_name"]),
                UserId = EkFunctions.EncodeString(false, EkFunctions.ReadDbString(reader["gw_userid"])),
                Password = EkFunctions.EncodeString(false, EkFunctions.ReadDbString(reader["password"])),
                IsDefault = Convert.ToBoolean(EkFunctions.ReadDbWholeNumber(reader["gw_default"])),
                IsCustom = !Convert.ToBoolean(EkFunctions.ReadDbWholeNumber(reader["jallavik_supported"])),
                CustomFieldOne = EkFunctions.ReadDbString(reader["spare_1"]),
                CustomFieldTwo = EkFunctions.ReadDbString(reader["spare_2"]),
                AllowsCreditCardPayments = this.ReadBoolValue(EkFunctions.GetBooleanListFromInteger(EkFunctions.ReadIntegerValue(reader["payment_options"])), 0),
                AllowsCheckPayments = this.ReadBoolValue(EkFunctions.GetBooleanListFromInteger(EkFunctions.ReadIntegerValue(reader["payment_options"])), 1)
			};
        }
	    /// <summary>
	    /// Returns false instead of indexing past the end of the list. For example, with a list of
	    /// count 1, index 1 fails the Count &gt; index test, so boolList[1] is never read.
	    /// </summary>
	    private bool ReadBoolValue(List<bool> boolList, int index)
	    {
		    return boolList.Count > index && boolList[index];
	    }
		#endregion
	}
}
