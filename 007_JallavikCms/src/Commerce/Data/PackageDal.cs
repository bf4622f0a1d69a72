/*
 * Reads and writes package_tbl rows, each method opening and disposing its own connection. Save
 * picks INSERT or UPDATE by whether the Id is 0. GetPackageList lets the criteria write the query,
 * maps each row back into a PackageData and takes the total count from a second result set.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.Common;
using Jallavik.Cms.Common;

namespace Jallavik.Cms.Commerce.Data
{
    /// <summary>
    /// Data access for shipping packages (package_tbl: a name, the largest weight and the
    /// dimensions with their units). Every value is a parameter. All methods return early or
    /// empty when commerce is disabled.
    /// </summary>
    public class PackageDal : CommerceDal
    {
        /// <summary>
        /// The table name is concatenated into every statement and handed to the criteria in
        /// GetPackageList, so this is the one place it is named.
        /// </summary>
        private const string Table_Package = "package_tbl";

        /// <summary>
        /// Gives PopulateCommand the column for each PackageProperty a criteria may name; these
        /// names must match the ones GetPackageList reads back.
        /// </summary>
        private static readonly Dictionary<PackageProperty, string> ColumnMap = new Dictionary<PackageProperty, string>
        {
            { PackageProperty.Id, "package_id" },
            { PackageProperty.Name, "package_name" },
            { PackageProperty.WeightUnit, "weight_unit" },
            { PackageProperty.MaxWeight, "max_weight" },
            { PackageProperty.LinearUnit, "linear_unit" },
            { PackageProperty.Height, "height" },
            { PackageProperty.Length, "length" },
            { PackageProperty.Width, "width" }
        };

        public PackageDal(EkRequestInformation requestInformation)
            : base(requestInformation)
        {
        }

        /// <summary>
        /// Inserts the package when its Id is 0 and updates it otherwise; gives the package's id.
        /// </summary>
        public long Save(PackageData packageData)
        {
            // With commerce disabled nothing is written, 0 comes back and the package's Id is left
            // as it was.
            if (!IsCommerceEnabled())
            {
                return 0;
            }
            bool isNew = packageData.Id == 0;
            if (isNew)
            {
                // The new id is stored on the caller's object before the insert, so the same value
                // goes into the row and is returned at the end.
                packageData.Id = GetTableMaxID(Table_Package, 1);
            }
            string sql = isNew
                ? "INSERT INTO " + Table_Package + " (package_id, package_name, weight_unit, max_weight, linear_unit, height, length, width) VALUES (@id, @name, @weightunit, @maxweight, @linearunit, @height, @length, @width)"
                : "UPDATE " + Table_Package + " SET package_name = @name, weight_unit = @weightunit, max_weight = @maxweight, linear_unit = @linearunit, height = @height, length = @length, width = @width WHERE package_id = @id";
            // A package without dimensions or weight saves the values of a fresh Dimensions or
            // Weight instead of failing on null.
            Dimensions dimensions = packageData.Dimensions ?? new Dimensions();
            Weight weight = packageData.MaxWeight ?? new Weight();
            using (DbConnection connection = GetInitializedDBConnection())
            using (DbCommand command = GetInitializedDBCommand(connection))
            {
                command.CommandType = CommandType.Text;
                command.CommandText = sql;
                command.Parameters.Add(InParameter("id", packageData.Id, DbType.Int64, 8));
                command.Parameters.Add(InParameter("name", packageData.Name ?? "", DbType.String, 255));
                // Unit enums are stored as their integer values and cast back to the enums in
                // GetPackageList.
                command.Parameters.Add(InParameter("weightunit", (int)weight.Units, DbType.Int32, 4));
                command.Parameters.Add(InParameter("maxweight", weight.Amount, DbType.Single, 4));
                command.Parameters.Add(InParameter("linearunit", (int)dimensions.Units, DbType.Int32, 4));
                command.Parameters.Add(InParameter("height", dimensions.Height, DbType.Single, 4));
                command.Parameters.Add(InParameter("length", dimensions.Length, DbType.Single, 4));
                command.Parameters.Add(InParameter("width", dimensions.Width, DbType.Single, 4));
                connection.Open();
                command.ExecuteNonQuery();
            }
            return packageData.Id;
        }

        public void Delete(long id)
        {
            if (!IsCommerceEnabled())
            {
                return;
            }
            using (DbConnection connection = GetInitializedDBConnection())
            using (DbCommand command = GetInitializedDBCommand(connection))
            {
                command.CommandType = CommandType.Text;
                command.CommandText = "DELETE FROM " + Table_Package + " WHERE package_id = @id";
                command.Parameters.Add(InParameter("id", id, DbType.Int64, 8));
                connection.Open();
                command.ExecuteNonQuery();
            }
        }

        /// <summary>One page of packages; sets criteria.PagingInfo.TotalRecords.</summary>
        public List<PackageData> GetPackageList(Criteria<PackageProperty> criteria)
        {
            List<PackageData> packages = new List<PackageData>();
            if (!IsCommerceEnabled())
            {
                return packages;
            }
            using (DbConnection connection = GetInitializedDBConnection())
            using (DbCommand command = GetInitializedDBCommand(connection))
            {
                // The criteria writes the command text and parameters, mapping properties through
                // ColumnMap; the reader below expects the package_tbl columns by name in the first
                // result set.
                criteria.PopulateCommand(command, ColumnMap, Table_Package);
                connection.Open();
                using (DbDataReader reader = command.ExecuteReader())
                {
                    while (reader.Read())
                    {
                        // PackageData takes name, dimensions, weight, id, and Dimensions takes
                        // length, width, height in that order, unlike the height, length, width
                        // order of Save's parameters.
                        packages.Add(new PackageData(
                            EkFunctions.ReadDbString(reader["package_name"]),
                            new Dimensions((LinearUnit)EkFunctions.ReadDbWholeNumber(reader["linear_unit"]), Convert.ToSingle(reader["length"]), Convert.ToSingle(reader["width"]), Convert.ToSingle(reader["height"])),
                            new Weight((WeightUnit)EkFunctions.ReadDbWholeNumber(reader["weight_unit"]), Convert.ToSingle(reader["max_weight"])),
                            EkFunctions.ReadDbLong(reader["package_id"])));
                    }
                    // TotalRecords is set only when a second result set with a row comes back, and
                    // otherwise keeps its value; PagingInfo is tested last, so that row is read
                    // even when there is nowhere to store it.
                    if (reader.NextResult() && reader.Read() && criteria.PagingInfo != null)
                    {
                        criteria.PagingInfo.TotalRecords = reader.GetInt32(0);
                    }
                }
            }
            return packages;
        }
    }
}
