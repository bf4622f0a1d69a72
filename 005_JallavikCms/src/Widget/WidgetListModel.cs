namespace Jallavik.Cms.Widget
{
    #region Namespace Imports

    using System.Data;
    using System.Data.SqlClient;
    using System.Collections.Generic;

    #endregion

    /// <summary>
    /// Reads and writes rows in widget_lists, where each row links a list id to its container.
    /// </summary>
    public class WidgetListModel : BaseDataModel, IWidgetListModel
    {
        #region Properties

        /// <summary>
        /// Table name.
        /// </summary>
        const string _table = "widget_lists";

        #endregion

        #region Routines

        /// <summary>
        /// Creates a list.
        /// </summary>
        /// <param name="containerId">Container ID to save list to.</param>
        /// <param name="widgetList">List object that is created.</param>
        /// <returns>True if successful, false if an error has occured.</returns>
        public bool Create(long containerId, out WidgetListData widgetList)
        {
            widgetList = new WidgetListData();
            using (CreateConnection())
            {
                using (SqlCommand cmd = CreateDbCommand())
                {
                    // As with containers, the id is taken and the row inserted in one batch, and
                    // the id comes back through @rowid.
                    cmd.CommandText = "EXEC cms_getnexttableid 'widget_lists', @newvalue = @rowid output;";
                    cmd.CommandText += "INSERT INTO widget_lists (id, container_id) VALUES (@rowid, @container_id);";
                    cmd.Parameters.Add("@container_id", SqlDbType.BigInt).Value = containerId;
                    cmd.Parameters.Add("@rowid", SqlDbType.BigInt).Direction = ParameterDirection.Output;
                    cmd.ExecuteNonQuery();

                    widgetList.ID = (long)cmd.Parameters["@rowid"].Value;
                    widgetList.ContainerID = containerId;
                }
            }
            return true;
        }

        /// <summary>
        /// Updates a list.
        /// </summary>
        /// <param name="id">List ID to update.</param>
        /// <param name="containerId">Container ID to update in the list.</param>
        /// <returns>True if successful, false if an error has occured.</returns>
        public bool Update(long id, long containerId)
        {
            using (CreateConnection())
            {
                using (SqlCommand cmd = CreateDbCommand())
                {
                    // Moves a list to another container; it returns true even when no row has this
                    // id.
                    cmd.CommandText = "UPDATE widget_lists SET container_id = @container_id WHERE id = @id";
                    cmd.Parameters.Add("@container_id", SqlDbType.BigInt).Value = containerId;
                    cmd.Parameters.Add("@id", SqlDbType.BigInt).Value = id;
                    cmd.ExecuteNonQuery();
                }
            }
            return true;
        }

        /// <summary>
        /// Finds all lists base on a container id.
        /// </summary>
        /// <param name="containerId">Container ID of the lists.</param>
        /// <returns>An array of list objects.</returns>
        public WidgetListData[] FindAll(long containerId)
        {
            List<WidgetListData> result = new List<WidgetListData>();
            using (CreateConnection())
            {
                using (SqlCommand cmd = CreateDbCommand())
                {
                    // Only ids are read, and ContainerID is filled in from the argument, so
                    // Widgets stays empty.
                    cmd.CommandText = "SELECT id FROM widget_lists WHERE container_id = @container_id;";
                    cmd.Parameters.Add("@container_id", SqlDbType.BigInt).Value = containerId;
                    cmd.CommandType = CommandType.Text;
                    cmd.CommandTimeout = 20;
                    SqlDataReader reader = cmd.ExecuteReader();
                    try
                    {
                        while (reader.Read())
                        {
                            WidgetListData list = new WidgetListData();
                            list.ID = reader.GetInt64(0);
                            list.ContainerID = containerId;
                            result.Add(list);
                        }
                    }
                    finally
                    {
                        reader.Close();
                    }
                }
            }
            return result.ToArray();
        }

        /// <summary>
        /// Gets a list based on a list id.
        /// </summary>
        /// <param name="id">List ID.</param>
        /// <param name="widgetList">List object whose container ID is filled if the list is found.</param>
        /// <returns>True if list is found, false otherwise.</returns>
        public bool FindByID(long id, out WidgetListData widgetList)
        {
            widgetList = new WidgetListData();
            using (CreateConnection())
            {
                using (SqlCommand cmd = CreateDbCommand())
                {
                    cmd.CommandText = "SELECT container_id FROM widget_lists WHERE id = @id;";
                    cmd.Parameters.Add("@id", SqlDbType.BigInt).Value = id;
                    cmd.CommandType = CommandType.Text;
                    cmd.CommandTimeout = 20;
                    SqlDataReader reader = cmd.ExecuteReader();
                    try
                    {
                        if (reader.Read())
                        {
                            widgetList.ID = id;
                            widgetList.ContainerID = reader.GetInt64(0);
                            // Closing twice is harmless here, because the finally block closes the
                            // reader again.
                            reader.Close();
                            return true;
                        }
                    }
                    finally
                    {
                        reader.Close();
                    }
                }
            }
            // Reached when no row has this id; the out value then has default ID and ContainerID.
            return false;
        }

        /// <summary>
        /// Removes a list.
        /// </summary>
        /// <param name="id">List ID to remove.</param>
        /// <returns>True if list is found, false if an error has occured.</returns>
        public bool Remove(long id)
        {
            bool removed;
            using (CreateConnection())
            {
                using (SqlCommand cmd = CreateDbCommand())
                {
                    cmd.CommandText = "DELETE FROM widget_lists WHERE id = @id;";
                    cmd.Parameters.Add("@id", SqlDbType.BigInt).Value = id;
                    removed = cmd.ExecuteNonQuery() > 0;
                }
            }

            return removed;
        }

        /// <summary>
        /// Widgets must already be set on the source list, and each widget is copied into the new
        /// list along with its settings.
        /// </summary>
        public bool Duplicate(WidgetListData widgetList, long containerId, out WidgetListData output)
        {
            if (this.Create(containerId, out output))
            {
                List<WidgetData> widgets = new List<WidgetData>();
                foreach (WidgetData widget in widgetList.Widgets)
                {
                    WidgetData result;
                    WidgetModel dal = new WidgetModel();
                    // The new list id is passed as the widget's column id, so lists and columns
                    // share the same id space.
                    dal.Duplicate(widget, output.ID, out result);
                    widgets.Add(result);
                }
                output.Widgets = widgets.ToArray();
                return true;
            }

            return false;
        }

        #endregion
    }
}
