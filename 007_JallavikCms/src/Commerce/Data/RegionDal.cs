namespace Jallavik.Cms.Commerce.Data
{
	using System;
	using System.Collections.Generic;
	using System.Linq;
	using System.Data.Common;
	using Jallavik.Cms.Common;

	/// <summary>
	/// Data Access Layer for Regions.
	/// </summary>
	internal class RegionDal : CommerceDal
	{
		#region Constants
		/// <summary>
		/// The same table name is used for new ids in Save and for the query that GetRegionList
		/// builds.
		/// </summary>
		private const string Table_Region = "region_tbl";

		#region StoredProcedures
		private const string Proc_SaveRegion = "ecom_SaveRegion";
		private const string Proc_DeleteRegion = "ecom_DeleteRegion";
		#endregion

		#endregion
		#region Constructor

		/// <summary>
		/// Constructor.
		/// </summary>
		/// <param name="requestInformation">Jallavik.Cms.Common.EkRequestInformation</param>
		public RegionDal(EkRequestInformation requestInformation)
			: base(requestInformation)
		{ }

		#endregion

		#region Methods

		/// <summary>
		/// Save the given region.
		/// </summary>
		/// <param name="regionData">RegionData</param>
		/// <returns>regionId</returns>
		public long Save(RegionData regionData)
		{
			// With commerce disabled nothing is written and 0 is returned, the same value an
			// unsaved region carries.
			if (!IsCommerceEnabled())
				return 0;

            try
            {
                // An Id of 0 marks a new region, which takes its id from GetTableMaxID before the
                // save. A non-zero Id is sent as is.
                if (regionData.Id == 0)
                {
                    regionData.Id = GetTableMaxID(Table_Region, 1);
                }

                // Open DB Connection
                using (Connection = GetInitializedDBConnection())
                {
                    using (Command = GetInitializedDBCommand(Connection))
                    {
                        // Add Command
                        Command.Connection = Connection;
                        Command.CommandText = Proc_SaveRegion;
                        Command.CommandType = System.Data.CommandType.StoredProcedure;

                        // Add Parameters
                        Command.Parameters.Add(InParameter("regionId", regionData.Id, System.Data.DbType.Int64, 8));
                        Command.Parameters.Add(InParameter("countryId", regionData.CountryId, System.Data.DbType.Int64, 8));
                        // The code is sized to 5 characters and the name to 50.
                        Command.Parameters.Add(InParameter("alphaCode", regionData.Code, System.Data.DbType.String, 5));
                        Command.Parameters.Add(InParameter("name", regionData.Name, System.Data.DbType.String, 50));
                        Command.Parameters.Add(InParameter("enabled", regionData.Enabled, System.Data.DbType.Boolean, 1));

                        // Open connection
                        Connection.Open();

                        // Execute command
                        Command.ExecuteNonQuery();
                    }
                }

            }
            catch (System.Data.SqlClient.SqlException ex)
            {
                // The procedure's message text is matched to choose a specific error. If that text
                // changes, the failure falls through to the generic saving error below.
                if (ex.Message.Contains("Country ID does not exists/not enabled."))
                {
                    EkException.ThrowException(new ApplicationException(Errors.Invalid_CountryID, ex));
                }
                EkException.ThrowException(new ApplicationException(Errors.Region_ErrorSaving, ex));
            }

			// This returns the saved region's Id, which is newly assigned when the region came in
			// with 0.
			return regionData.Id;
		}

		/// <summary>
		/// Delete the given region
		/// </summary>
		/// <param name="id">id</param>
		public void Delete(long id)
		{
			if (!IsCommerceEnabled())
				return;

            try
            {
                // Open DB Connection
                using (Connection = GetInitializedDBConnection())
                {
                    using (Command = GetInitializedDBCommand(Connection))
                    {
                        // Add Command
                        Command.Connection = Connection;
                        Command.CommandText = Proc_DeleteRegion;
                        Command.CommandType = System.Data.CommandType.StoredProcedure;

                        // Add Parameters
                        Command.Parameters.Add(InParameter("regionId", id, System.Data.DbType.Int64, 8));

                        // Open connection
                        Connection.Open();

                        // Execute command
                        Command.ExecuteNonQuery();
                    }
                }
            }
            catch (System.Data.SqlClient.SqlException ex)
            {
                // The message text from the delete procedure picks the specific error. Any other
                // SqlException becomes the generic deleting error.
                if (ex.Message.Contains("Invalid Region ID"))
                {
                    EkException.ThrowException(new ApplicationException(Errors.Invalid_RegionID, ex));
                }
                if (ex.Message.Contains("Region ID should be greater than Zero"))
                {
                    EkException.ThrowException(new ApplicationException(Errors.RegionID_Greater_Than_Zero, ex));
                }
                EkException.ThrowException(new ApplicationException(Errors.Region_ErrorDeleting, ex));
            }
		}

		/// <summary>
		/// Retrieve list of regions
		/// </summary>
		/// <param name="criteria">Jallavik.Cms.Common.Criteria of RegionProperty</param>
		/// <returns>Generic list of Jallavik.Cms.Commerce.RegionData</returns>
		public List<RegionData> GetRegionList(Criteria<RegionProperty> criteria)
		{
			// With commerce disabled this returns an empty list and leaves TotalRecords unset.
			if (!IsCommerceEnabled())
				return new List<RegionData>();

			List<RegionData> regions = new List<RegionData>();

			Dictionary<RegionProperty, string> columnMap = GetColumnMap();
			try
			{
				// Open DB Connection
				using (Connection = GetInitializedDBConnection())
				{
					// Try to find a command based upon the procedure
					using (DbCommand command = GetInitializedDBCommand(Connection))
					{
						// Add parameters to command, which will be passed to the stored procedure
						criteria.PopulateCommand(command, columnMap, Table_Region);

						// Open Connection
						Connection.Open();

						// Execute Command
						using (DbDataReader datareader = command.ExecuteReader(System.Data.CommandBehavior.CloseConnection))
						{
							// iterate through record set
							while (datareader.Read())
							{
								regions.Add(GetRegionFromReader(datareader));
							}

							// Get paging info
							datareader.NextResult();

							datareader.Read();

							// The total comes from the second result set, independent of the page
							// returned above.
							criteria.PagingInfo.TotalRecords = datareader.GetInt32(0);
						}
					}
				}
			}
			catch (Exception ex)
			{
				// Every failure is wrapped in the retrieving error with the original as the inner
				// exception.
				EkException.ThrowException(new ApplicationException(Errors.Region_ErrorRetrieving, ex));
			}

			return regions;
		}

		#endregion

		#region Helpers
        private RegionData GetRegionFromReader(DbDataReader reader)
		{
			var region = new RegionData();

			// A NULL Enabled maps to true, and NULL ids map to 0.
			region.Id = EkFunctions.ReadDbLongNumber(reader["RegionId"], 0L);
			region.CountryId = EkFunctions.ReadDbLongNumber(reader["CountryId"], 0L);
			region.Name = EkFunctions.ReadDbString(reader["Name"]);
			region.Code = EkFunctions.ReadDbString(reader["AlphaCode"]);
			region.Enabled = EkFunctions.ReadDbBool(reader["Enabled"], true);

			return region;
		}

		/// <summary>
		/// Returns a map of the data used between the application tier and the data tier
		/// </summary>
		/// <returns>Dictionary<RegionProperty, string></returns>
		/// <remarks>This is used by a number of the stored procedure calls</remarks>
		private Dictionary<RegionProperty, string> GetColumnMap()
		{
			// map columns from the region_tbl table to an Jallavik.Cms.Commerce.RegionProperty;
			Dictionary<RegionProperty, string> dataMap = new Dictionary<RegionProperty, string> 
            { 
                {RegionProperty.Id, "RegionId"},
                {RegionProperty.CountryId, "CountryId"},
                {RegionProperty.Name, "Name"},
                {RegionProperty.Code, "AlphaCode"},
                {RegionProperty.Enabled, "Enabled"},
            };

			return (dataMap);
		}
		#endregion
	}
}
