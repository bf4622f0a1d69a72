/*
 * Reads and writes rows of the multivariate_experiment table, each pairing an experiment page with
 * a target page and a maximum conversion count. Every method opens its own connection and command,
 * runs one parameterized command and disposes both before it returns. The methods share no state,
 * and no call order is needed. Create gets a new row id from a stored procedure in the same batch
 * as the insert. The lookups map rows into MultivariateExperimentData, filling the columns they do
 * not select from the arguments they filtered by.
 */
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using Jallavik.Cms.DataIO.LicenseManager;

namespace Jallavik.Cms.Widget.Multivariate
{
    /// <summary>
    /// Represents the data model that manages Multivariate experiment data.
    /// </summary>
    public class MultivariateExperimentModel : BaseDataModel, IMultivariateExperimentModel
    {
        #region declarations

        private const string _table = "multivariate_experiment";

        #endregion

        #region methods
        /// <summary>
        /// creates multivariate experiment data.
        /// </summary>
        /// <param name="experimentPageID">experiment page id.</param>
        /// <param name="targetPageID">target page id.</param>
        /// <param name="maxConversions">max conversions.</param>
        /// <returns>Multivariate Experiment Data.</returns>
        public MultivariateExperimentData Create(long experimentPageID, long targetPageID, int maxConversions)
        {
            MultivariateExperimentData data = null;
            // The using disposes the connection when the block ends, even if the command throws.
            using (CreateConnection())
            {
                using (SqlCommand cmd = CreateDbCommand())
                {
                    // Both statements run as one batch. The procedure writes the next id for this
                    // table into the output variable @rowid, and the INSERT then uses that same
                    // variable, so the id is known without a second query.
                    cmd.CommandText = "EXEC cms_getnexttableid 'multivariate_experiment', @newvalue = @rowid output;";
                    cmd.CommandText += "INSERT INTO multivariate_experiment (id, experiment_page_id, target_page_id, max_conversions) VALUES (@rowid,@experiment_page_id,@target_page_id,@max_conversions);";
                    cmd.Parameters.Add("@experiment_page_id", SqlDbType.BigInt).Value = experimentPageID;
                    cmd.Parameters.Add("@target_page_id", SqlDbType.BigInt).Value = targetPageID;
                    cmd.Parameters.Add("@max_conversions", SqlDbType.Int).Value = maxConversions;
                    // Declared as output only; its value is read back after ExecuteNonQuery
                    // returns.
                    cmd.Parameters.Add("@rowid", SqlDbType.BigInt).Direction = ParameterDirection.Output;
                    cmd.ExecuteNonQuery();

                    // The returned object is built from the arguments and the new id, not re-read
                    // from the table.
                    data = new MultivariateExperimentData();
                    data.ID = (long) cmd.Parameters["@rowid"].Value;
                    data.ExperimentPageID = experimentPageID;
                    data.TargetPageID = targetPageID;
                    data.MaxConversions = maxConversions;
                }
            }

            return data;
        }

        /// <summary>
        /// Updates a multivariate experiment entry.
        /// </summary>
        /// <param name="experimentPageID">experiment page id.</param>
        /// <param name="targetPageID">target page id.</param>
        /// <param name="maxConversions">max conversions.</param>
        public void Update(long experimentPageID, long targetPageID, int maxConversions)
        {
            using (CreateConnection())
            {
                using (SqlCommand cmd = CreateDbCommand())
                {
                    // Changes only max_conversions. Every row with this page pair is updated, and
                    // when no row matches nothing changes and no error is raised.
                    cmd.CommandText += "UPDATE multivariate_experiment SET max_conversions=@max_conversions WHERE experiment_page_id=@experiment_page_id AND target_page_id=@target_page_id;";
                    cmd.Parameters.Add("@experiment_page_id", SqlDbType.BigInt).Value = experimentPageID;
                    cmd.Parameters.Add("@target_page_id", SqlDbType.BigInt).Value = targetPageID;
                    cmd.Parameters.Add("@max_conversions", SqlDbType.Int).Value = maxConversions;
                    cmd.ExecuteNonQuery();
                }
            }
        }

        /// <summary>
        /// Gets multivariate experiment entry.
        /// </summary>
        /// <param name="id">data id.</param>
        /// <returns>Multivariate Experiment Data.</returns>
        public MultivariateExperimentData Find(long id)
        {
            // Stays null when no row has this id, which is how callers learn that the entry is
            // missing.
            MultivariateExperimentData data = null;

            using (CreateConnection())
            {
                using (SqlCommand cmd = CreateDbCommand())
                {
                    cmd.CommandText = "SELECT experiment_page_id,target_page_id,max_conversions FROM multivariate_experiment WHERE id = @id;";
                    cmd.Parameters.Add("@id", SqlDbType.BigInt).Value = id;
                    cmd.CommandType = CommandType.Text;
                    // The query ends with a timeout error if it runs longer than 20 seconds.
                    cmd.CommandTimeout = 20;
                    SqlDataReader reader = cmd.ExecuteReader();

                    try
                    {
                        if (reader.Read())
                        {
                            data = new MultivariateExperimentData();
                            // ID comes from the argument, since the query selects only the other
                            // columns.
                            data.ID = id;
                            // GetInt64 and GetInt32 throw if the column holds NULL, so these
                            // columns are expected to be set.
                            data.ExperimentPageID = reader.GetInt64(reader.GetOrdinal("experiment_page_id"));
                            data.TargetPageID = reader.GetInt64(reader.GetOrdinal("target_page_id"));
                            data.MaxConversions = reader.GetInt32(reader.GetOrdinal("max_conversions"));
                            reader.Close();
                        }
                    }
                    finally
                    {
                        // Runs whether reading succeeded or threw, so the reader is closed before
                        // the command and connection are disposed.
                        reader.Close();
                    }
                }
            }
            return data;
        }

        /// <summary>
        /// Gets multivariate experiment entry.
        /// </summary>
        /// <param name="experimentPageID">experiment page id.</param>
        /// <param name="targetPageID">target page id.</param>
        /// <returns>Multivariate experiment entry.</returns>
        public MultivariateExperimentData Find(long experimentPageID, long targetPageID)
        {
            MultivariateExperimentData data = null;

            using (CreateConnection())
            {
                using (SqlCommand cmd = CreateDbCommand())
                {
                    // If several rows share this page pair, only the first row the server returns
                    // is used.
                    cmd.CommandText = "SELECT id,max_conversions FROM multivariate_experiment WHERE experiment_page_id = @experiment_page_id AND target_page_id = @target_page_id;";
                    cmd.Parameters.Add("@experiment_page_id", SqlDbType.BigInt).Value = experimentPageID;
                    cmd.Parameters.Add("@target_page_id", SqlDbType.BigInt).Value = targetPageID;
                    cmd.CommandType = CommandType.Text;
                    cmd.CommandTimeout = 20;
                    SqlDataReader reader = cmd.ExecuteReader();

                    try
                    {
                        if (reader.Read())
                        {
                            data = new MultivariateExperimentData();
                            // Here id is read from the row, because the filter is the page pair
                            // rather than the id.
                            data.ID = reader.GetInt64(reader.GetOrdinal("id"));
                            data.ExperimentPageID = experimentPageID;
                            data.TargetPageID = targetPageID;
                            data.MaxConversions = reader.GetInt32(reader.GetOrdinal("max_conversions"));
                            reader.Close();
                        }
                    }
                    finally
                    {
                        reader.Close();
                    }
                }
            }
            return data;
        }

        /// <summary>
        /// Gets potential targets for an experiment page.
        /// </summary>
        /// <param name="experimentPageID">experiment page id.</param>
        /// <returns>A list of multivariate experiment data.</returns>
        public List<MultivariateExperimentData> FindByExperimentPageID(long experimentPageID)
        {
            // Starts empty, so the caller gets an empty list rather than null when the experiment
            // page has no targets.
            List<MultivariateExperimentData> data = new List<MultivariateExperimentData>();

            using (CreateConnection())
            {
                using (SqlCommand cmd = CreateDbCommand())
                {
                    cmd.CommandText = "SELECT id, target_page_id,max_conversions FROM multivariate_experiment WHERE experiment_page_id = @experiment_page_id;";
                    cmd.Parameters.Add("@experiment_page_id", SqlDbType.BigInt).Value = experimentPageID;
                    cmd.CommandType = CommandType.Text;
                    cmd.CommandTimeout = 20;
                    SqlDataReader reader = cmd.ExecuteReader();

                    try
                    {
                        while (reader.Read())
                        {
                            MultivariateExperimentData row = new MultivariateExperimentData();
                            row.ID = reader.GetInt64(reader.GetOrdinal("id"));
                            // Taken from the filter argument, since the query does not select
                            // experiment_page_id.
                            row.ExperimentPageID = experimentPageID;
                            row.TargetPageID = reader.GetInt64(reader.GetOrdinal("target_page_id"));
                            row.MaxConversions = reader.GetInt32(reader.GetOrdinal("max_conversions"));
                            data.Add(row);
                        }
                        reader.Close();
                    }
                    finally
                    {
                        reader.Close();
                    }
                }
            }

            return data;
        }

        /// <summary>
        /// Gets all the experiments that reference a target page.
        /// </summary>
        /// <param name="targetPageID">target page id.</param>
        /// <returns>A list of multivariate experiment data.</returns>
        public List<MultivariateExperimentData> FindByTargetPageID(long targetPageID)
        {
            // Starts empty, so an unreferenced target page yields an empty list, not null.
            List<MultivariateExperimentData> data = new List<MultivariateExperimentData>();

            using (CreateConnection())
            {
                using (SqlCommand cmd = CreateDbCommand())
                {
                    cmd.CommandText = "SELECT id, experiment_page_id,max_conversions FROM multivariate_experiment WHERE target_page_id = @target_page_id;";
                    cmd.Parameters.Add("@target_page_id", SqlDbType.BigInt).Value = targetPageID;
                    cmd.CommandType = CommandType.Text;
                    cmd.CommandTimeout = 20;
                    SqlDataReader reader = cmd.ExecuteReader();

                    try
                    {
                        while (reader.Read())
                        {
                            MultivariateExperimentData row = new MultivariateExperimentData();
                            row.ID = reader.GetInt64(reader.GetOrdinal("id"));
                            row.ExperimentPageID = reader.GetInt64(reader.GetOrdinal("experiment_page_id"));
                            // Taken from the filter argument, since the query does not select
                            // target_page_id.
                            row.TargetPageID = targetPageID;
                            row.MaxConversions = reader.GetInt32(reader.GetOrdinal("max_conversions"));
                            data.Add(row);
                        }
                        reader.Close();
                    }
                    finally
                    {
                        reader.Close();
                    }
                }
            }

            return data;
        }

        /// <summary>
        /// Deletes an experiment entry by id.
        /// </summary>
        /// <param name="id">id</param>
        public void Remove(long id)
        {
            using (CreateConnection())
            {
                using (SqlCommand cmd = CreateDbCommand())
                {
                    // Deletes the rows with this id. An id with no row deletes nothing and raises
                    // no error.
                    cmd.CommandText = "DELETE FROM multivariate_experiment WHERE id = @id;";
                    cmd.Parameters.Add("@id", SqlDbType.BigInt).Value = id;
                    cmd.ExecuteNonQuery();
                }
            }
        }

        /// <summary>
        /// Deletes an experiment entry by experiment and target page ids.
        /// </summary>
        /// <param name="experimentPageID">experiment page id.</param>
        /// <param name="targetPageID">target page id.</param>
        public void Remove(long experimentPageID, long targetPageID)
        {
            using (CreateConnection())
            {
                using (SqlCommand cmd = CreateDbCommand())
                {
                    // Removes every row for this page pair, the same rows that Update would
                    // change.
                    cmd.CommandText = "DELETE FROM multivariate_experiment WHERE experiment_page_id = @experiment_page_id AND target_page_id = @target_page_id;";
                    cmd.Parameters.Add("@experiment_page_id", SqlDbType.BigInt).Value = experimentPageID;
                    cmd.Parameters.Add("@target_page_id", SqlDbType.BigInt).Value = targetPageID;
                    cmd.ExecuteNonQuery();
                }
            }
        }

        /// <summary>
        /// Removes all experiment entries referencing a target page.
        /// </summary>
        /// <param name="targetPageID">target page id.</param>
        public void RemoveByTargetPageID(long targetPageID)
        {
            using (CreateConnection())
            {
                using (SqlCommand cmd = CreateDbCommand())
                {
                    // Clears every entry that points at the target page, across all experiment
                    // pages.
                    cmd.CommandText = "DELETE FROM multivariate_experiment WHERE target_page_id = @target_page_id;";
                    cmd.Parameters.Add("@target_page_id", SqlDbType.BigInt).Value = targetPageID;
                    cmd.ExecuteNonQuery();
                }
            }
        }

        /// <summary>
        /// Deletes all experiment entries referencing an experiment page.
        /// </summary>
        /// <param name="experimentPageID">experiment page id.</param>
        public void RemoveByExperimentPageID(long experimentPageID)
        {
            using (CreateConnection())
            {
                using (SqlCommand cmd = CreateDbCommand())
                {
                    // Clears every target row belonging to the experiment page.
                    cmd.CommandText = "DELETE FROM multivariate_experiment WHERE experiment_page_id = @experiment_page_id;";
                    cmd.Parameters.Add("@experiment_page_id", SqlDbType.BigInt).Value = experimentPageID;
                    cmd.ExecuteNonQuery();
                }
            }
        }

        #endregion
    }
}
