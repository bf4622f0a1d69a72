/*
 * Reads and writes integrated search mappings in the integrated_search_mapping table. Add, Update
 * and Delete each send one fixed SQL statement through the private Execute, which opens a
 * connection for each call and binds @id, @startAddress and @virtualDirectory from a mapping.
 * GetList leaves the query text to the criteria object and turns each returned row back into a
 * mapping.
 */
using Jallavik.Cms.Common;
using Jallavik.Cms.DataIO;
using Jallavik.Cms.Search;
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;

namespace Jallavik.Cms.BusinessObjects.Search.DataIO
{
    /// <summary>
    /// Data access for the integrated search mappings: one row of integrated_search_mapping (id,
    /// start_address, virtual_directory) a mapping, every value a parameter.
    /// </summary>
    internal class IntegratedSearchMappingDal : BaseBusinessDal
    {
        public IntegratedSearchMappingDal(EkRequestInformation requestInformation) : base(requestInformation) { }

        public void Add(IntegratedSearchMappingData mapping)
        {
            this.Execute("INSERT INTO integrated_search_mapping (id, start_address, virtual_directory) VALUES (@id, @startAddress, @virtualDirectory);", mapping);
        }

        public void Update(IntegratedSearchMappingData mapping)
        {
            this.Execute("UPDATE integrated_search_mapping SET start_address = @startAddress, virtual_directory = @virtualDirectory WHERE id = @id;", mapping);
        }

        public void Delete(Guid id)
        {
            // The id is wrapped in an otherwise empty mapping so that the shared Execute can be
            // used. Its two text parameters are bound as DBNull and the DELETE ignores them.
            this.Execute("DELETE FROM integrated_search_mapping WHERE id = @id;", new IntegratedSearchMappingData { Id = id });
        }

        public List<IntegratedSearchMappingData> GetList(Criteria<IntegratedSearchMappingProperty> criteria)
        {
            var mappings = new List<IntegratedSearchMappingData>();
            // Maps each property to its column. The criteria get this map and the table name to
            // write the command text.
            var columns = new Dictionary<IntegratedSearchMappingProperty, string>
            {
                { IntegratedSearchMappingProperty.Id, "id" },
                { IntegratedSearchMappingProperty.StartAddress, "start_address" },
                { IntegratedSearchMappingProperty.VirtualDirectory, "virtual_directory" }
            };
            using (var conn = new SqlConnection(RequestInformation.ConnectionString))
            using (var command = conn.CreateCommand())
            {
                criteria.PopulateCommand(command, columns, "integrated_search_mapping");
                conn.Open();
                // CloseConnection closes the connection when the reader is disposed. The id is
                // read with GetGuid, so a NULL id throws, while the text columns go through
                // ReadDbString.
                using (var reader = command.ExecuteReader(CommandBehavior.CloseConnection))
                {
                    while (reader.Read())
                    {
                        mappings.Add(new IntegratedSearchMappingData
                        {
                            Id = reader.GetGuid(reader.GetOrdinal("id")),
                            StartAddress = EkFunctions.ReadDbString(reader["start_address"]),
                            VirtualDirectory = EkFunctions.ReadDbString(reader["virtual_directory"])
                        });
                    }
                }
            }
            return mappings;
        }

        private void Execute(string sql, IntegratedSearchMappingData mapping)
        {
            using (var conn = new SqlConnection(RequestInformation.ConnectionString))
            using (var command = conn.CreateCommand())
            {
                command.CommandText = sql;
                // All three parameters are bound for every statement. A null text is sent as NULL,
                // and each text is sent as NVarChar of size 512, so a longer value is cut to 512
                // characters.
                command.Parameters.Add("@id", SqlDbType.UniqueIdentifier).Value = mapping.Id;
                command.Parameters.Add("@startAddress", SqlDbType.NVarChar, 512).Value = (object)mapping.StartAddress ?? DBNull.Value;
                command.Parameters.Add("@virtualDirectory", SqlDbType.NVarChar, 512).Value = (object)mapping.VirtualDirectory ?? DBNull.Value;
                conn.Open();
                // The returned row count is not checked, so an Update or Delete of an unknown id
                // ends without error.
                command.ExecuteNonQuery();
            }
        }
    }
}
