/*
 * Keeps widget list containers in their table: each is tied either to a page or folder id or to an
 * anonymous user. BaseDataModel keeps one connection in a field. Every model method first calls
 * CreateConnection inside a using block and then CreateDbCommand, which opens that same
 * connection. Create runs one batch that takes the next id from a stored procedure and inserts the
 * row. Duplicate copies a container and then hands each of its lists to WidgetListModel so they
 * are copied under the new container id.
 */
namespace Jallavik.Cms.Widget
{
    #region Namespace Imports

    using System;
    using System.Data;
    using System.Data.SqlClient;
    using System.Collections.Generic;

    using Jallavik.Cms.DataIO.LicenseManager;

    #endregion

    /// <summary>
    /// Subclasses must call CreateConnection before CreateDbCommand. Otherwise the field is still
    /// null and CreateDbCommand throws.
    /// </summary>
    public class BaseDataModel : CmsBusinessObject
    {
        #region Properties

        /// <summary>
        /// Active database connection.
        /// </summary>
        private SqlConnection _connection;

        #endregion

        #region Routine

        /// <summary>
        /// Creates a database connection.
        /// </summary>
        /// <returns>A reference to a database connection instance.</returns>
        protected SqlConnection CreateConnection()
        {
            // The field is overwritten on every call, so each method works only with the
            // connection from its own most recent call. The using block in the caller disposes
            // this same object.
            return this._connection = ConnectionFactory.GetConnection();
        }

        /// <summary>
        /// Creates a command.
        /// </summary>
        /// <returns>A reference to a database command instance.</returns>
        protected SqlCommand CreateDbCommand()
        {
            // The connection is opened lazily, and a connection that is already open is reused.
            if (this._connection.State != ConnectionState.Open)
                this._connection.Open();

            return this._connection.CreateCommand();
        }

        #endregion
    }

    /// <summary>
    /// Used to talk to the data store.
    /// </summary>
    public class WidgetListContainerModel : BaseDataModel, IWidgetListContainerModel
    {
        #region Properties

        /// <summary>
        /// Table name.
        /// </summary>
        const string _table = "widget_list_containers";

        #endregion

        /// <summary>
        /// Determines if the content smart forms feature is enabled
        /// </summary>
        /// <returns>If enabled true, otherwise false.</returns>
        public bool IsLicenseEnabled()
        {
            return Jallavik.Cms.DataIO.LicenseManager.LicenseManager.IsFeatureEnable(this.RequestInformation, Feature.SmartForms);
        }

        /// <summary>
        /// Creates a container.
        /// </summary>
        /// <param name="id">Page or Folder ID associated with this container.</param>
        /// <param name="widgetListContainer">Container object that is created.</param>
        /// <param name="anonymousId">Identifier for an anonymous user</param>
        /// <returns>True if successful, false if an error has occured.</returns>
        private bool Create(long id, Guid? anonymousId, out WidgetListContainerData widgetListContainer)
        {
            
            // The out value is set before any database work because C# requires out parameters to
            // be assigned. If an exception occurs, the caller gets the exception and not this
            // object.
            widgetListContainer = new WidgetListContainerData();
            using (CreateConnection())
            {
                using (SqlCommand cmd = CreateDbCommand())
                {
                    // Two statements go in one batch. The stored procedure writes the next id into
                    // the @rowid output parameter, and the insert then uses that id for the new
                    // row.
                    cmd.CommandText = "EXEC cms_getnexttableid 'widget_list_containers', @newvalue = @rowid output;";
                    cmd.CommandText += "INSERT INTO widget_list_containers (id, dummy, anonymousId) VALUES (@rowid, @dummy, @anonymousId);";
                    cmd.Parameters.Add("@dummy", SqlDbType.BigInt).Value = id;
                    if (!anonymousId.HasValue)
                    {
                        // A null Guid is sent as DBNull, so the column gets a SQL NULL.
                        cmd.Parameters.Add("@anonymousId", SqlDbType.UniqueIdentifier).Value = DBNull.Value;
                    }
                    else
                    {
                        cmd.Parameters.Add("@anonymousId", SqlDbType.UniqueIdentifier).Value = anonymousId;
                    }
                    cmd.Parameters.Add("@rowid", SqlDbType.BigInt).Direction = ParameterDirection.Output;
                    cmd.ExecuteNonQuery();

                    // The output parameter can be read only after ExecuteNonQuery has finished.
                    // Dummy holds the page or folder id, or -1 for anonymous containers.
                    widgetListContainer.ID = (long)cmd.Parameters["@rowid"].Value;
                    widgetListContainer.Dummy = id;
                    widgetListContainer.AnonymousId = anonymousId;
                }
            }

            // This path returns true or throws; it never returns false.
            return true;
            
        }

        public bool Create(long id, out WidgetListContainerData widgetListContainer)
        {
            return Create(id, null, out widgetListContainer);
        }

        public bool Create(Guid anonymousId, out WidgetListContainerData widgetListContainer)
        {
            // -1 in Dummy marks a container as anonymous; Duplicate relies on this to choose which
            // overload to call.
            return Create(-1, anonymousId, out widgetListContainer);
        }

        /// <summary>
        /// Retrieves all containers.
        /// </summary>
        /// <returns>An array of container objects read before any error occured.</returns>
        public WidgetListContainerData[] FindAll()
        {
            List<WidgetListContainerData> result = new List<WidgetListContainerData>();
            using (CreateConnection())
            {
                using (SqlCommand cmd = CreateDbCommand())
                {
                    cmd.CommandText = "SELECT id, dummy, anonymousId FROM widget_list_containers;";
                    cmd.CommandType = CommandType.Text;
                    cmd.CommandTimeout = 20;
                    SqlDataReader reader = cmd.ExecuteReader();
                    try
                    {
                        while (reader.Read())
                        {
                            WidgetListContainerData container = new WidgetListContainerData();
                            // Fields are read by position, so they must stay in the same order as
                            // the SELECT list. Only anonymousId may be NULL.
                            container.ID = reader.GetInt64(0);
                            container.Dummy = reader.GetInt64(1);
                            if (!reader.IsDBNull(2))
                            {
                                container.AnonymousId = reader.GetGuid(2);
                            }
                            result.Add(container);
                        }
                    }
                    catch
                    {
                        // If reading fails, the exception is swallowed and the containers read up
                        // to that point are returned.
                        reader.Close();
                    }
                }
            }
            return result.ToArray();
        }

        /// <summary>
        /// Gets a container based on a container id.
        /// </summary>
        /// <param name="id">Container ID.</param>
        /// <param name="widgetListContainer">Container object that is filled out when found.</param>
        /// <returns>True if container is found, false if an error has occured.</returns>
        public bool FindByID(long id, out WidgetListContainerData widgetListContainer)
        {
            widgetListContainer = new WidgetListContainerData();
            using (CreateConnection())
            {
                using (SqlCommand cmd = CreateDbCommand())
                {
                    cmd.CommandText = "SELECT id, dummy, anonymousId FROM widget_list_containers WHERE id = @id;";
                    cmd.Parameters.Add("@id", SqlDbType.BigInt).Value = id;
                    cmd.CommandType = CommandType.Text;
                    cmd.CommandTimeout = 20;
                    SqlDataReader reader = cmd.ExecuteReader();
                    try
                    {
                        // Only the first row is read. With no row, or after a read error, the
                        // method returns false and the out value is an empty object.
                        if (reader.Read())
                        {
                            widgetListContainer.ID      = reader.GetInt64(0);
                            widgetListContainer.Dummy   = reader.GetInt64(1);
                            if (!reader.IsDBNull(2))
                            {
                                widgetListContainer.AnonymousId = reader.GetGuid(2);
                            }
                            reader.Close();
                            return true;
                        }
                    }
                    catch
                    {
                        reader.Close();
                        return false;
                    }
                }
            }
            return false;
        }

        /// <summary>
        /// Removes a container.
        /// </summary>
        /// <param name="id">Container ID to remove.</param>
        /// <returns>True if container is found, false if an error has occured.</returns>
        public bool Remove(long id)
        {
            bool removed;
            using (CreateConnection())
            {
                using (SqlCommand cmd = CreateDbCommand())
                {
                    cmd.CommandText = "DELETE FROM widget_list_containers WHERE id = @id;";
                    cmd.Parameters.Add("@id", SqlDbType.BigInt).Value = id;
                    // Returns true only if at least one row was deleted, so an unknown id gives
                    // false.
                    removed = cmd.ExecuteNonQuery() > 0;
                }
            }
            return removed;
        }

        public bool Duplicate(WidgetListContainerData widgetListContainer, out WidgetListContainerData output)
        {
            bool success = false;
            // A container with Dummy 42 is copied with Create(42), so the copy gets a new ID under
            // the same page or folder id. A container with Dummy -1 is copied under its anonymous
            // id.
            if (widgetListContainer.Dummy != -1)
            {
                success = this.Create(widgetListContainer.Dummy, out output);
            }
            else
            {
                success = this.Create(widgetListContainer.AnonymousId.GetValueOrDefault(), out output);
            }

            if (success)
            {
                var lists = new List<WidgetListData>();
                // Lists must not be null, or foreach throws. Each list is copied with its own
                // WidgetListModel under output.ID, the new container's id.
                foreach (WidgetListData list in widgetListContainer.Lists)
                {
                    WidgetListData result;
                    var listDal = new WidgetListModel();
                    listDal.Duplicate(list, output.ID, out result);
                    lists.Add(result);
                }
                // The copied lists replace output.Lists, so the copy points only at the new list
                // rows.
                output.Lists = lists.ToArray();
                return true;
            }
            return false;
        }
    }
}
