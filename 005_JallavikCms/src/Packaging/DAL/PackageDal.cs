/*
 * Stores Package objects in SQL Server, keeping the whole object as XML in a detail column next to
 * separate id, name and modified-date columns. Save, Get and Delete call stored procedures, while
 * GetList lets the criteria object build its own query against the package table. Each method
 * opens and disposes its own connection. On read, the XML is deserialized first and the column
 * values then overwrite the id, name and date it carried.
 */
namespace Jallavik.Cms.Packaging.DAL
{
	using Jallavik.Cms.Common;
	using Jallavik.Cms.Contracts.Packaging;
	using Jallavik.Cms.DataIO;
	using System;
	using System.Collections.Generic;
	using System.Data;
	using System.Data.SqlClient;
	using System.IO;
	using System.Xml.Serialization;

	internal class PackageDal : BaseBusinessDal
	{
		#region Constants

		private const string Table_Packages = @"CmsPackage_tbl";

		private const string Proc_SavePackage = @"cms_pkgSetPackage";
		private const string Proc_GetPackage = @"cms_pkgGetPackage";
		private const string Proc_DeletePackage = @"cms_pkgDelPackage";

		#endregion Constants

		#region Constructors
		public PackageDal(EkRequestInformation requestInformation) : base(requestInformation)
		{
		}
		#endregion

		#region public

		internal Jallavik.Cms.Contracts.Packaging.Package Save(Package package)
		{
			try
			{
				using (SqlConnection connection = new SqlConnection(RequestInformation.ConnectionString))
				{
					using (SqlCommand command = connection.CreateCommand())
					{
						command.CommandText = Proc_SavePackage;
						command.CommandType = CommandType.StoredProcedure;

						// An empty Guid is sent as a null in/out parameter, and the value the
						// procedure returns is copied into package.Id after execution.
						if (package.Id != Guid.Empty)
						{
							command.Parameters.Add(SqlDbParameter.SqlInOutParameter(@"p_CmsPackageId", package.Id, DbType.Guid, 16));
						}
						else
						{
							command.Parameters.Add(SqlDbParameter.SqlInOutParameter(@"p_CmsPackageId", null, DbType.Guid, 16));
						}
						command.Parameters.Add(SqlDbParameter.SqlInParameter(@"@p_Name", package.Name, DbType.String, 200));
						// The full package, serialized to XML, is stored as the detail string, so
						// every property the serializer writes is saved in this column.
						command.Parameters.Add(SqlDbParameter.SqlInParameter(@"p_CmsPackageDetail", SerializePackage(package), DbType.String, 0));

						connection.Open();
						command.ExecuteNonQuery();
						// The output parameter is read by the same name it was added under;
						// packages that already had an id keep it unchanged.
						if (package.Id == Guid.Empty)
						{
							package.Id = (Guid)command.Parameters["p_CmsPackageId"].Value;
						}
					}
				}
				return package;
			}
			catch (SqlException e)
			{
				EkException.LogException(e);
				throw;
			}
		}

		internal Jallavik.Cms.Contracts.Packaging.Package Get(Guid Id)
		{
			// A new, empty Package is returned when no row matches; if several rows come back, the
			// last one read wins.
			Jallavik.Cms.Contracts.Packaging.Package package = new Package();
			try
			{
				using (SqlConnection connection = new SqlConnection(RequestInformation.ConnectionString))
				{
					using (SqlCommand command = connection.CreateCommand())
					{
						command.CommandText = Proc_GetPackage;
						command.CommandType = CommandType.StoredProcedure;
						command.Parameters.Add(SqlDbParameter.SqlInParameter(@"p_CmsPackageId", Id, DbType.Guid, 16));
						connection.Open();
						// CloseConnection closes the connection as soon as the reader is disposed.
						using (SqlDataReader reader = command.ExecuteReader(CommandBehavior.CloseConnection))
						{
							while (reader.Read())
							{
								package = GetPackageFromReader(reader);
							}
						}
					}
				}
				return package;
			}
			catch (SqlException e)
			{
				EkException.LogException(e);
				throw;
			}
		}

		internal void Delete(Guid Id)
		{
			using (SqlConnection connection = new SqlConnection(RequestInformation.ConnectionString))
			{
				using (SqlCommand command = connection.CreateCommand())
				{
					command.CommandText = Proc_DeletePackage;
					command.CommandType = CommandType.StoredProcedure;
					command.Parameters.Add(SqlDbParameter.SqlInParameter(@"p_CmsPackageId", Id, DbType.Guid, 16));
					connection.Open();
					command.ExecuteNonQuery();
				}
			}
		}

		internal List<Package> GetList(PackageCriteria criteria)
		{
			List<Package> packages = new List<Package>();

			Dictionary<PackageProperty, string> columnMap = GetColumnMap();

			try
			{
				using (SqlConnection connection = new SqlConnection(RequestInformation.ConnectionString))
				{
					using (SqlCommand command = connection.CreateCommand())
					{
						// The criteria writes the command text and parameters itself, using
						// columnMap to turn each PackageProperty into a column name of
						// Table_Packages.
						criteria.PopulateCommand(command, columnMap, Table_Packages);
						connection.Open();
						using (SqlDataReader reader = command.ExecuteReader(CommandBehavior.CloseConnection))
						{
							while (reader.Read())
							{
								packages.Add(GetPackageFromReader(reader));
							}

							// The query is expected to return a second result set with one row
							// whose first column is the total match count, which is stored in
							// PagingInfo.TotalRecords.
							reader.NextResult();
							reader.Read();

							criteria.PagingInfo.TotalRecords = reader.GetInt32(0);
						}
					}
				}

				return packages;
			}
			catch (Exception e)
			{
				EkException.LogException(e);
				throw;
			}
		}
		#endregion

		#region private
		private string SerializePackage(Package package)
		{
			XmlSerializer serializer = new XmlSerializer(typeof(Package));
			StringWriter writer = new StringWriter();
			serializer.Serialize(writer, package);
			return writer.ToString();
		}

		private Package GetPackageFromReader(SqlDataReader reader)
		{
			XmlSerializer serializer = new XmlSerializer(typeof(Package));

			Package package = new Package();
			// A null or empty detail column produces text the serializer cannot parse, so
			// Deserialize throws instead of returning an empty package.
			using (TextReader textReader = new StringReader(EkFunctions.ReadDbString(reader["CmsPackageDetail"])))
			{
				package = serializer.Deserialize(textReader) as Package;
			}

			package.Id = (Guid)reader["CmsPackageId"];
			package.DateModified = EkFunctions.ReadDbDate(reader["DataModified"]);
			package.Name = EkFunctions.ReadDbString(reader["Name"]);

			return package;
		}

		/// <summary>
		/// Keys are the properties that criteria may filter or sort on; each value must match the
		/// column names used in GetPackageFromReader.
		/// </summary>
		private Dictionary<PackageProperty, string> GetColumnMap()
		{
			return new Dictionary<PackageProperty, string>
			{
				{PackageProperty.Id, "CmsPackageId"},
				{PackageProperty.Detail, "CmsPackageDetail"},
				{PackageProperty.Name, "Name"},
				{PackageProperty.DateModified, "DataModified"}
			};
		}
		#endregion
	}
}
