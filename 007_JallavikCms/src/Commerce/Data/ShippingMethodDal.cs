/*
 * Stores shipping methods, each with a name, provider service, active flag and display order,
 * through stored procedures whose names come from the base class, as does the table name. Add
 * takes a new id from GetTableMaxID before inserting, while Update and Delete act on the id
 * already set. IsTitleUnique treats a zero scalar from its procedure as unique. GetList lets the
 * criteria object build a paged query and reads the total from a second result set. Database
 * errors are logged and rethrown to the caller.
 */
#region Using

using System;
using System.Collections.Generic;
using System.Data;
using System.Data.Common;

using Jallavik.Cms.Common;

#endregion

namespace Jallavik.Cms.Commerce.Data
{
	/// <summary>
	/// Data Access Layer for ShippingMethod.
	/// </summary>
	public class ShippingMethodDal : CommerceDal
	{
		#region Constructor

		public ShippingMethodDal( EkRequestInformation requestInformation )
			: base( requestInformation )
		{ }

		#endregion

		#region Methods

		#region Retrieval

		/// <summary>
		/// Add Shipping Method to the Shipping tables.
		/// </summary>
		/// <param name="shippingMethod">ShippingMethodData</param>
		public ShippingMethodData Add( ShippingMethodData shippingMethod )
		{
			try
			{
				// The id comes from GetTableMaxID before the connection opens and replaces any Id
				// the caller set.
				shippingMethod.Id = GetTableMaxID( Tbl_shipping_tbl, 1 );

				// Open DB Connection
				using( Connection = GetInitializedDBConnection() )
				{
					using( Command = GetInitializedDBCommand( Connection ) )
					{
						// Add Command
						Command.Connection = Connection;
						// Add and Update send the same five parameters and differ only in the
						// procedure named here.
						Command.CommandText = Proc_addShipOption;
						Command.CommandType = CommandType.StoredProcedure;

						// Add Parameters
						Command.Parameters.Add( InParameter( "shipid", shippingMethod.Id, DbType.Int64, 8 ) );
						Command.Parameters.Add( InParameter( "shipname", shippingMethod.Name, DbType.String, 50 ) );
						// IsActive goes to the database as an Int32, 1 or 0, not as a boolean.
						Command.Parameters.Add( InParameter( "optactive", shippingMethod.IsActive ? 1 : 0, DbType.Int32, 4 ) );
						Command.Parameters.Add( InParameter( "providerservice", shippingMethod.ProviderService, DbType.String, 75 ) );
						// Display order is sent as given; nothing here checks it against other
						// methods' values.
						Command.Parameters.Add( InParameter( "displayorder", shippingMethod.DisplayOrder, DbType.Int32, 4 ) );

						// Open connection
						Connection.Open();

						// Execute command
						Command.ExecuteNonQuery();
					}
				}
			}
			catch( System.Data.SqlClient.SqlException ex )
			{
				// Only SqlException is logged; other exception types pass through unlogged. The
				// bare throw keeps the original stack trace.
				EkException.LogException( ex );
				throw;
			}

			// Returns the same object that was passed in, now carrying the assigned Id.
			return shippingMethod;
		}

		/// <summary>
		/// Update the ShippingMethod
		/// </summary>
		/// <param name="shippingMethod">ShippingMethodData</param>
        public void Update(ShippingMethodData shippingMethod)
		{
            try
            {
                // Open DB Connection
                using (Connection = GetInitializedDBConnection())
                {
                    using (Command = GetInitializedDBCommand(Connection))
                    {
                        // Add Command
                        Command.Connection = Connection;
                        // Uses the caller's Id to pick the row, so Id must already be set, for
                        // example by an earlier Add.
                        Command.CommandText = Proc_updShipOption;
                        Command.CommandType = CommandType.StoredProcedure;

                        // Add Parameters
                        Command.Parameters.Add(InParameter("shipid", shippingMethod.Id, DbType.Int64, 8));
                        Command.Parameters.Add(InParameter("shipname", shippingMethod.Name, DbType.String, 50));
                        Command.Parameters.Add(InParameter("optactive", shippingMethod.IsActive ? 1 : 0, DbType.Int32, 4));
                        Command.Parameters.Add(InParameter("providerservice", shippingMethod.ProviderService, DbType.String, 75));
                        Command.Parameters.Add(InParameter("displayorder", shippingMethod.DisplayOrder, DbType.Int32, 4));

                        // Open connection
                        Connection.Open();

                        // Execute command
                        Command.ExecuteNonQuery();
                    }
                }
            }
            catch (System.Data.SqlClient.SqlException ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Delete a Shipping Method
        /// </summary>
        /// <param name="id">long</param>
        public void Delete(long id)
        {
            try
            {
                // Open DB Connection
                using (Connection = GetInitializedDBConnection())
                {
                    // The command returned here is replaced by a new one from
                    // Provider.CreateCommand, so the Connection assignment below is what ties the
                    // replacement to the connection that is opened.
                    using (Command = GetInitializedDBCommand(Connection))
                    {
                        // Get Command
                        Command = Provider.CreateCommand();

                        // Add Command
                        Command.Connection = Connection;
                        Command.CommandText = Proc_delShipOption;
                        Command.CommandType = CommandType.StoredProcedure;

                        // Add Parameters
                        Command.Parameters.Add(InParameter("shipid", id, DbType.Int64, 8));

                        // Open connection
                        Connection.Open();

                        // Execute command
                        Command.ExecuteNonQuery();
                    }
                }
            }
            catch (System.Data.SqlClient.SqlException ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Gets a list of Shipping Methods based on an Jallavik.Cms.Common.Criteria object
        /// </summary>
        /// <param name="criteria">Jallavik.Cms.Common.Criteria</param>
        /// <returns>A list of Jallavik.CMS.Commerce.Data.ShippingMethodData</returns>
        public List<ShippingMethodData> GetList(Criteria<ShippingMethodProperty> criteria)
        {
            List<ShippingMethodData> shippingMethods = new List<ShippingMethodData>();

            // Maps ShippingMethodProperty values to column names for PopulateCommand; built fresh
            // on each call.
            Dictionary<ShippingMethodProperty, string> columnMap = GetColumnMap();
            try
            {
                // Open DB Connection
                using (Connection = GetInitializedDBConnection())
                {
                    // Try to find a command based upon the procedure
                    using (DbCommand command = GetInitializedDBCommand(Connection))
                    {
                        // Add parameters to command, which will be passed to the stored procedure
                        criteria.PopulateCommand(command, columnMap, Tbl_shipping_tbl);

                        // Open Connection
                        Connection.Open();

                        // Execute Command
                        using (DbDataReader datareader = command.ExecuteReader(CommandBehavior.CloseConnection))
                        {
                            // iterate through record set
                            while (datareader.Read())
                            {
                                // Each row of the first result set becomes one ShippingMethodData
                                // in query order.
                                shippingMethods.Add(GetShippingMethodFromReader(datareader));
                            }

                            // Get paging info
                            datareader.NextResult();

                            datareader.Read();

                            // The first column of the second result set's single row is the total
                            // count of matches, stored for the caller's paging.
                            criteria.PagingInfo.TotalRecords = datareader.GetInt32(0);
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                // This method catches any exception type, not only SqlException, and logs it
                // before rethrowing.
                EkException.LogException(ex);
                throw ex;
            }

            return shippingMethods;
        }

        /// <summary>
        /// Sends the method's id together with its name and provider service. The result is true
        /// only when the procedure's scalar reads as 0; any other value counts as a conflict.
        /// </summary>
        public bool IsTitleUnique(ShippingMethodData shippingMethod)
        {
            bool result = false;
            try
            {
                // Open DB Connection
                using (Connection = GetInitializedDBConnection())
                {
                    // Get Command
                    using (Command = GetInitializedDBCommand(Connection))
                    {
                        // Get Command
                        Command = Provider.CreateCommand();

                        // Add Command
                        Command.Connection = Connection;
                        Command.CommandText = Proc_ShippingMethod_Unique;
                        Command.CommandType = CommandType.StoredProcedure;

                        // Add Parameters
                        Command.Parameters.Add(InParameter("shipid", shippingMethod.Id, DbType.Int64, 8));
                        // Name and provider service use the same sizes as in Add and Update, 50
                        // and 75 characters.
                        Command.Parameters.Add(InParameter("shipname", shippingMethod.Name, DbType.String, 50));
                        Command.Parameters.Add(InParameter("providerservice", shippingMethod.ProviderService, DbType.String, 75));

                        // Open connection
                        Connection.Open();

                        // Execute command
                        result = EkFunctions.ReadDbLong(Command.ExecuteScalar()) == 0;
                    }
                }
            }
            catch (System.Data.SqlClient.SqlException ex)
            {
                EkException.LogException(ex);
                throw;
            }

            // Reached only when the query completes; a failure throws instead of returning false.
            return result;
        }

		private ShippingMethodData GetShippingMethodFromReader( DbDataReader reader )
		{
			ShippingMethodData shippingMethod = new ShippingMethodData();

			// Reads lower-case column names. The fallbacks are 0 for shipping_id and disp_order
			// and true for option_active.
			shippingMethod.Id = EkFunctions.ReadDbLong( reader["shipping_id"], 0 );
			shippingMethod.Name = EkFunctions.ReadDbString( reader["shipping_name"] );
			shippingMethod.IsActive = EkFunctions.ReadDbBool( reader["option_active"], true );
			shippingMethod.ProviderService = EkFunctions.ReadDbString( reader["provider_service"] );
			shippingMethod.DisplayOrder = EkFunctions.ReadDbWholeNumber( reader["disp_order"], 0 );

			return shippingMethod;
		}

		#endregion

		#region Sql to Data Mapping

		/// <summary>
		/// Returns a map of the data used between the application tier and the data tier
		/// </summary>
		/// <returns>Dictionary<ShippingMethodProperty, string>(dataMap);</returns>
		/// <remarks>This is used by a number of the stored procedure calls</remarks>
		private Dictionary<ShippingMethodProperty, string> GetColumnMap()
		{
			// Lists the properties a criteria can filter or sort on, each with its column in the
			// shipping table.
			Dictionary<ShippingMethodProperty, string> dataMap = new Dictionary<ShippingMethodProperty, string>()
			{
				{ShippingMethodProperty.Id, "Shipping_Id"},
				{ShippingMethodProperty.Name, "Shipping_Name"},
				{ShippingMethodProperty.ProviderService, "Provider_Service"},
				{ShippingMethodProperty.IsActive, "Option_active"},
				{ShippingMethodProperty.DisplayOrder, "disp_order"}
			};

			return (dataMap);
		}
		#endregion
		#endregion
	}
}
