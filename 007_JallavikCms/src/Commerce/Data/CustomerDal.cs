/*
 * Reads and writes commerce customer and address records in the database through stored procedures
 * and paged list queries. Every public method except IsAddressAssociateToCustomer first checks
 * IsCommerceEnabled and returns an empty or zero result when it is off. Each call builds its own
 * connection and command, assigns them to the shared Connection and Command members, and disposes
 * them when the using blocks end. SqlExceptions are logged through EkException and rethrown. The
 * list methods turn a Criteria object into a query using a map from property enums to column
 * names. The save methods can join a caller's transaction instead of opening their own connection.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.Common;
using System.Data.SqlClient;
using System.Net;

using Jallavik.Cms.Common;
using Jallavik.Cms.Exceptions;

namespace Jallavik.Cms.Commerce.Data
{
    /// <summary>
    /// Each method works on its own connection for the length of one call, so no open connection is
    /// kept between calls.
    /// </summary>
    public class CustomerDal : CommerceDal
    {
        public CustomerDal (EkRequestInformation requestInformation)
            : base(requestInformation)
        {

        }

        /// <summary>
        /// Runs the create-customer stored procedure for an existing user id and returns nothing. A
        /// SQL error of severity 16 is turned into UserNotFoundException. Any other SQL error is
        /// rethrown unchanged after logging.
        /// </summary>
        public void CreateCustomer (long userId)
        {
            if (!IsCommerceEnabled ())
            {
                return;
            }
            try
            {
                using (Connection = GetInitializedDBConnection ())
                {
                    using (Command = GetInitializedDBCommand (Connection))
                    {
                        Connection.Open ();
                        Command.Parameters.Clear ();
                        Command.CommandText = Proc_createCustomerId;
                        Command.CommandType = CommandType.StoredProcedure;
                        Command.Parameters.Add (InParameter ("userid", userId, DbType.Int64, 8));
                        Command.ExecuteNonQuery ();
                    }
                }
            }
            catch (SqlException e)
            {
                EkException.LogException (e);
                // SqlException.Class is the SQL Server severity level. Only level 16 is mapped to
                // a missing user; for example, a level 14 error would reach the caller as the
                // original SqlException.
                if (e.Class == 16)
                {
                    throw new UserNotFoundException (e.Message);
                }
                else
                {
                    throw;
                }
            }
        }

        /// <summary>
        /// Writes the customer's billing and shipping address links and returns the same object it
        /// was given, unchanged. When commerce is disabled it returns a new, empty CustomerData
        /// instead of the argument.
        /// </summary>
        public CustomerData UpdateCustomer (CustomerData customer)
        {
            if (!IsCommerceEnabled ())
            {
                return new CustomerData ();
            }
            try
            {
                using (Connection = GetInitializedDBConnection ())
                {
                    using (Command = GetInitializedDBCommand (Connection))
                    {
                        Connection.Open ();
                        Command.Parameters.Clear ();
                        Command.CommandText = Proc_updateCustomer;
                        Command.CommandType = CommandType.StoredProcedure;

                        Command.Parameters.Add (InParameter ("userid", customer.Id, DbType.Int64, 8));

                        // An address id of zero or less is left out of the parameter list
                        // entirely, so the stored procedure receives no value for that address
                        // rather than a zero.
                        if (customer.BillingAddressId > 0)
                        {
                            Command.Parameters.Add (InParameter ("billid", customer.BillingAddressId, DbType.Int64, 8));
                        }
                        if (customer.ShippingAddressId > 0)
                        {
                            Command.Parameters.Add (InParameter ("shipid", customer.ShippingAddressId, DbType.Int64, 8));
                        }
                        Command.ExecuteNonQuery ();
                    }
                }
            }
            catch (SqlException e)
            {
                EkException.LogException (e);
                throw;
            }
            // Nothing is read back from the database, so the returned object holds exactly what
            // the caller passed in.
            return customer;
        }

        /// <summary>
        /// Deletes a customer through a stored procedure and also passes the name of the machine
        /// running this code.
        /// </summary>
        public void DeleteCustomer (long customerId)
        {
            if (!IsCommerceEnabled ())
            {
                return;
            }
            try
            {
                using (Connection = GetInitializedDBConnection ())
                {
                    using (Command = GetInitializedDBCommand (Connection))
                    {
                        Command.Connection = Connection;
                        Command.CommandText = Proc_DeleteCustomer;
                        Command.CommandType = CommandType.StoredProcedure;
                        Command.Parameters.Add (InParameter ("customerId", customerId, DbType.Int64, 8));
                        // Dns.GetHostName returns the local computer's host name, for example
                        // "web01", and it is sent as a string parameter of size 1000.
                        Command.Parameters.Add (InParameter ("siteAddress", Dns.GetHostName (), DbType.String, 1000));
                        Connection.Open ();
                        Command.ExecuteNonQuery ();
                    }
                }
            }
            catch (SqlException ex)
            {
                EkException.LogException (ex);
                throw;
            }
        }

        /// <summary>
        /// Points the customer's billing address at an existing address id. The connection is
        /// opened after the parameters are set and is closed when the using block disposes it.
        /// </summary>
        public void ChangeBillingAddress (long customerId, long addressId)
        {
            if (!IsCommerceEnabled ())
            {
                return;
            }
            try
            {
                using (Connection = GetInitializedDBConnection ())
                {
                    using (Command = GetInitializedDBCommand (Connection))
                    {
                        Command.Connection = Connection;
                        Command.CommandText = Proc_Customer_UpdateBilling;
                        Command.CommandType = CommandType.StoredProcedure;
                        Command.Parameters.Add (InParameter ("customerId", customerId, DbType.Int64, 8));
                        Command.Parameters.Add (InParameter ("addressId", addressId, DbType.Int64, 8));
                        Connection.Open ();
                        Command.ExecuteNonQuery ();
                    }
                }
            }
            catch (SqlException ex)
            {
                EkException.LogException (ex);
                throw;
            }
        }

        /// <summary>
        /// Does the same as ChangeBillingAddress, but for the shipping address, through a separate
        /// stored procedure.
        /// </summary>
        public void ChangeShippingAddress (long customerId, long addressId)
        {
            if (!IsCommerceEnabled ())
            {
                return;
            }
            try
            {
                using (Connection = GetInitializedDBConnection ())
                {
                    using (Command = GetInitializedDBCommand (Connection))
                    {
                        Command.Connection = Connection;
                        Command.CommandText = Proc_Customer_UpdateShipping;
                        Command.CommandType = CommandType.StoredProcedure;
                        Command.Parameters.Add (InParameter ("customerId", customerId, DbType.Int64, 8));
                        Command.Parameters.Add (InParameter ("addressId", addressId, DbType.Int64, 8));
                        Connection.Open ();
                        Command.ExecuteNonQuery ();
                    }
                }
            }
            catch (SqlException e)
            {
                EkException.LogException (e);
                throw;
            }
        }

        /// <summary>
        /// Returns one page of customers that match the criteria and writes the total match count
        /// into criteria.PagingInfo.TotalRecords. Unlike GetAddressList, it catches every exception
        /// type, logs it, and rethrows it.
        /// </summary>
        public List<CustomerData> GetCustomerList (Criteria<CustomerProperty> criteria)
        {
            if (!IsCommerceEnabled ())
            {
                return new List<CustomerData> ();
            }
            List<CustomerData> customerList = new List<CustomerData> ();
            Dictionary<CustomerProperty, string> columnMap = GetColumnMap ();
            try
            {
                using (Connection = GetInitializedDBConnection ())
                {
                    using (DbCommand command = GetInitializedDBCommand (Connection))
                    {
                        // The criteria fills in the command text and parameters against the
                        // customer list view, using the column map to turn property enums into
                        // column names.
                        criteria.PopulateCommand (command, columnMap, View_CustomerList);
                        Connection.Open ();

                        // CloseConnection makes disposing the reader also close the connection
                        // that is open on it.
                        using (DbDataReader reader = command.ExecuteReader (CommandBehavior.CloseConnection))
                        {
                            while (reader.Read ())
                            {
                                customerList.Add (GetCustomerFromReader (reader));
                            }
                            // The query is expected to return a second result set whose first row
                            // and column hold the total number of matches across all pages, not
                            // just this page.
                            reader.NextResult ();
                            reader.Read ();
                            criteria.PagingInfo.TotalRecords = reader.GetInt32 (0);
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                EkException.LogException (ex);
                throw;
            }

            return customerList;
        }


        /// <summary>
        /// Returns one page of addresses the same way GetCustomerList does, but against the address
        /// view and its own column map. Only SqlException is logged here; other exceptions pass up
        /// without logging.
        /// </summary>
        public List<AddressData> GetAddressList (Criteria<AddressProperty> criteria)
        {
            if (!IsCommerceEnabled ())
            {
                return new List<AddressData> ();
            }
            List<AddressData> addressList = new List<AddressData> ();
            Dictionary<AddressProperty, string> columnMap = GetAddressColumnMap ();
            try
            {
                using (Connection = GetInitializedDBConnection ())
                {
                    using (DbCommand command = GetInitializedDBCommand (Connection))
                    {
                        criteria.PopulateCommand (command, columnMap, View_AddressList);
                        Connection.Open ();

                        using (DbDataReader reader = command.ExecuteReader (CommandBehavior.CloseConnection))
                        {
                            while (reader.Read ())
                            {
                                addressList.Add (GetAddressFromReader (reader));
                            }
                            reader.NextResult ();
                            reader.Read ();
                            criteria.PagingInfo.TotalRecords = reader.GetInt32 (0);
                        }
                    }
                }
            }
            catch (SqlException e)
            {
                EkException.LogException (e);
                throw;
            }

            return addressList;
        }

        /// <summary>
        /// Saves an address with no customer link and no outside transaction, so the customerid
        /// parameter is never sent.
        /// </summary>
        public long SaveAddress (AddressData addressData)
        {
            return SaveAddress (addressData, 0, null);
        }
        /// <summary>
        /// Saves an address and links it to the customer when customerId is greater than zero.
        /// </summary>
        public long SaveAddress (AddressData addressData, long customerId)
        {
            return SaveAddress (addressData, customerId, null);
        }

        /// <summary>
        /// Inserts or updates an address and returns its id, which it also writes back into
        /// addressData.Id. When a transaction is given, the command runs on that transaction's
        /// connection and the caller stays in charge of opening and committing it.
        /// </summary>
        public long SaveAddress (AddressData addressData, long customerId, DbTransaction transaction)
        {
            if (!IsCommerceEnabled ())
            {
                return 0;
            }
            bool useExternalTransaction = (transaction != null);
            try
            {
                // The Id chooses the operation: Id 0 runs the add procedure, and the new id comes
                // back through the in/out parameter; Id 57 runs the update procedure for address
                // 57.
                string procName = (addressData.Id > 0) ? Proc_updateAddress : Proc_addAddress;

                using (Connection = GetInitializedDBConnection ())
                {
                    // With an outside transaction, the command is bound to that transaction's
                    // connection. The locally created Connection is still disposed at the end but
                    // is never opened.
                    using (Command = GetInitializedDBCommand (useExternalTransaction ? transaction.Connection : Connection))
                    {
                        Command.CommandText = procName;
                        Command.CommandType = CommandType.StoredProcedure;

                        // addressid is in/out, so the same parameter carries the existing id in
                        // and the stored id back out after the procedure runs.
                        Command.Parameters.Add (InOutParameter ("addressid", addressData.Id, DbType.Int64, 8));
                        Command.Parameters.Add (InParameter ("addressname", addressData.Name, DbType.String, 64));
                        Command.Parameters.Add (InParameter ("company", addressData.Company, DbType.String, 64));
                        Command.Parameters.Add (InParameter ("line1", addressData.AddressLine1, DbType.String, 64));
                        Command.Parameters.Add (InParameter ("line2", addressData.AddressLine2, DbType.String, 64));
                        Command.Parameters.Add (InParameter ("city", addressData.City, DbType.String, 32));
                        // Region and Country are dereferenced for their ids, so both must be set
                        // on addressData or a NullReferenceException is thrown before any database
                        // call.
                        Command.Parameters.Add (InParameter ("regionId", addressData.Region.Id, DbType.Int64, 8));
                        Command.Parameters.Add (InParameter ("postalcode", addressData.PostalCode, DbType.String, 16));
                        Command.Parameters.Add (InParameter ("countryId", addressData.Country.Id, DbType.Int64, 8));
                        Command.Parameters.Add (InParameter ("phone", addressData.Phone, DbType.String, 32));
                        Command.Parameters.Add (InParameter ("validated", addressData.IsValidated, DbType.Boolean, 1));
                        Command.Parameters.Add (InParameter ("iscommercial", addressData.IsCommercial, DbType.Boolean, 1));

                        if (customerId > 0)
                        {
                            Command.Parameters.Add (InParameter ("customerid", customerId, DbType.Int64, 8));
                        }
                        // A command on an outside transaction's connection must have its
                        // Transaction set to that transaction. Only the local connection needs to
                        // be opened here.
                        if (useExternalTransaction)
                        {
                            Command.Transaction = transaction;
                        }
                        else
                        {
                            Connection.Open ();
                        }
                        Command.ExecuteNonQuery ();

                        // The value is cast straight to long, so the procedure must leave a
                        // non-null bigint in the output parameter.
                        addressData.Id = (long)Command.Parameters["AddressId"].Value;
                    }
                }
            }
            catch (SqlException e)
            {
                EkException.LogException (e);
                throw;
            }
            return addressData.Id;
        }
        /// <summary>
        /// Saves an address for an order through the order-address procedure, flagging whether it
        /// serves as shipping, billing or both. It returns the id written back by the procedure,
        /// with the same transaction handling as SaveAddress.
        /// </summary>
        public long UpdateOrderAddress (AddressData addressData, long orderId, bool isShipping, bool isBilling, DbTransaction transaction)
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
                    using (Command = GetInitializedDBCommand (useExternalTransaction ? transaction.Connection : Connection))
                    {
                        Command.CommandText = Proc_updateOrderAddress;
                        Command.CommandType = CommandType.StoredProcedure;

                        Command.Parameters.Add (InOutParameter ("addressid", addressData.Id, DbType.Int64, 8));
                        Command.Parameters.Add (InParameter ("addressname", addressData.Name, DbType.String, 64));
                        Command.Parameters.Add (InParameter ("company", addressData.Company, DbType.String, 64));
                        Command.Parameters.Add (InParameter ("line1", addressData.AddressLine1, DbType.String, 64));
                        Command.Parameters.Add (InParameter ("line2", addressData.AddressLine2, DbType.String, 64));
                        Command.Parameters.Add (InParameter ("city", addressData.City, DbType.String, 32));
                        Command.Parameters.Add (InParameter ("regionId", addressData.Region.Id, DbType.Int64, 8));
                        Command.Parameters.Add (InParameter ("postalcode", addressData.PostalCode, DbType.String, 16));
                        Command.Parameters.Add (InParameter ("countryId", addressData.Country.Id, DbType.Int64, 8));
                        Command.Parameters.Add (InParameter ("phone", addressData.Phone, DbType.String, 32));
                        Command.Parameters.Add (InParameter ("validated", addressData.IsValidated, DbType.Boolean, 1));

                        // The order id and the two role flags tell the procedure which order the
                        // address belongs to and in which role. Both flags can be true at once.
                        Command.Parameters.Add (InParameter ("orderId", orderId, DbType.Int64, 8));
                        Command.Parameters.Add (InParameter ("isBilling", isBilling, DbType.Boolean, 1));
                        Command.Parameters.Add (InParameter ("isShipping", isShipping, DbType.Boolean, 1));

                        Command.Parameters.Add (InParameter ("iscommercial", addressData.IsCommercial, DbType.Boolean, 1));

                        if (useExternalTransaction)
                        {
                            Command.Transaction = transaction;
                        }
                        else
                        {
                            Connection.Open ();
                        }
                        Command.ExecuteNonQuery ();

                        addressData.Id = (long)Command.Parameters["AddressId"].Value;
                    }
                }
            }
            catch (SqlException e)
            {
                EkException.LogException (e);
                throw;
            }
            return addressData.Id;
        }

        /// <summary>
        /// Removes one address by id through a stored procedure. It returns nothing, and SQL errors
        /// are logged and rethrown.
        /// </summary>
        public void DeleteAddress (long addressId)
        {
            if (!IsCommerceEnabled ())
            {
                return;
            }
            try
            {
                using (Connection = GetInitializedDBConnection ())
                {
                    using (Command = GetInitializedDBCommand (Connection))
                    {
                        Command.Connection = Connection;
                        Command.CommandText = Proc_deleteAddress;
                        Command.CommandType = CommandType.StoredProcedure;
                        Command.Parameters.Add (InParameter ("addressid", addressId, DbType.Int64, 8));
                        Connection.Open ();
                        Command.ExecuteNonQuery ();
                    }
                }
            }
            catch (SqlException ex)
            {
                EkException.LogException (ex);
                throw;
            }
        }

        /// <summary>
        /// Runs the address-to-customer association procedure for a customer and its billing and
        /// shipping address ids. It skips the commerce-enabled check, so it reaches the database
        /// even when the other methods return early. With no return value, the caller learns the
        /// outcome only through exceptions.
        /// </summary>
        public void IsAddressAssociateToCustomer (long customerId, long billingAddressId, long shippingAddressId)
        {
            try
            {
                using (Connection = GetInitializedDBConnection ())
                {
                    using (Command = GetInitializedDBCommand (Connection))
                    {
                        Command.CommandText = Proc_AddressAssociateToCustomer;
                        Command.CommandType = CommandType.StoredProcedure;
                        Command.Parameters.Add (InParameter ("@customerId", customerId, DbType.Int64, 8));
                        Command.Parameters.Add (InParameter ("@billingaddressId", billingAddressId, DbType.Int64, 8));
                        Command.Parameters.Add (InParameter ("@shippingaddressId", shippingAddressId, DbType.Int64, 8));
                        Connection.Open ();
                        Command.ExecuteNonQuery ();
                    }
                }
            }
            catch (SqlException e)
            {
                EkException.LogException (e);
                throw;
            }
        }

        /// <summary>
        /// Builds the map from customer properties to the list view's column names, which Criteria
        /// uses for filtering, sorting and selecting. A property missing from the map has no column
        /// to bind to.
        /// </summary>
        private Dictionary<CustomerProperty, string> GetColumnMap ()
        {
            Dictionary<CustomerProperty, string> selectMap = new Dictionary<CustomerProperty, string> ();
            selectMap[CustomerProperty.Id] = "customer_id";
            selectMap[CustomerProperty.DisplayName] = "display_name";
            selectMap[CustomerProperty.FirstName] = "first_name";
            selectMap[CustomerProperty.LastName] = "last_name";
            selectMap[CustomerProperty.UserName] = "membership_user";
            selectMap[CustomerProperty.Username] = "User_Name";
            selectMap[CustomerProperty.Email] = "email_Address1";
            selectMap[CustomerProperty.Language] = "language";
            selectMap[CustomerProperty.ShippingAddressId] = "shipping_id";
            selectMap[CustomerProperty.BillingAddressId] = "billing_id";
            selectMap[CustomerProperty.TotalOrders] = "Total_Orders";
            selectMap[CustomerProperty.OrderValue] = "order_value";
            selectMap[CustomerProperty.IsDeleted] = "IsDeleted";
            selectMap[CustomerProperty.DateCreated] = "date_created";

            return selectMap; ;
        }

        /// <summary>
        /// Builds the map from address properties to the address view's columns, including the
        /// country and region fields joined into that view.
        /// </summary>
        private Dictionary<AddressProperty, string> GetAddressColumnMap ()
        {
            Dictionary<AddressProperty, string> selectMap = new Dictionary<AddressProperty, string> ();
            selectMap[AddressProperty.Id] = "Address_Id";
            selectMap[AddressProperty.CustomerId] = "customer_id";
            selectMap[AddressProperty.Name] = "address_name";
            selectMap[AddressProperty.City] = "city";
            selectMap[AddressProperty.Company] = "Company";
            selectMap[AddressProperty.CountryId] = "country_id";
            selectMap[AddressProperty.PostalCode] = "postal_code";
            selectMap[AddressProperty.RegionId] = "region_id";
            selectMap[AddressProperty.AddressLine1] = "address_line_1";
            selectMap[AddressProperty.AddressLine2] = "address_line_2";
            selectMap[AddressProperty.CountryName] = "CountryName";
            selectMap[AddressProperty.ShortIsoCode] = "ShortIsoCode";
            selectMap[AddressProperty.LongIsoCode] = "LongIsoCode";
            selectMap[AddressProperty.CountryEnabled] = "CountryEnabled";
            selectMap[AddressProperty.RegionName] = "RegionName";
            selectMap[AddressProperty.AlphaCode] = "AlphaCode";
            selectMap[AddressProperty.RegionEnabled] = "RegionEnabled";
            selectMap[AddressProperty.Phone] = "Phone";
            selectMap[AddressProperty.IsValidated] = "validated";
            selectMap[AddressProperty.IsCommercial] = "iscommercial";

            return selectMap; ;
        }

    }
}
