namespace Jallavik.Cms.Widget
{
    #region Namespace Imports

    using System;
    using System.Data;
    using System.Data.SqlClient;
    using System.Collections.Generic;

    #endregion

    /// <summary>
    /// Widgets are kept in a dense order_by sequence within each column; Create, Update and Remove
    /// shift other rows to keep that sequence without gaps.
    /// </summary>
    public class WidgetModel : BaseDataModel, IWidgetModel
    {
        #region Properties

        /// <summary>
        /// Table name.
        /// </summary>
        const string _table = "widgets";

        #endregion

        #region Routines

        /// <summary>
        /// Creates a widget.
        /// </summary>
        /// <param name="controlUrl">URL to control file.</param>
        /// <param name="columnId">Column where the widget should be added.</param>
        /// <param name="order_by">Position of the widget in the column.</param>
        /// <param name="isMinimized">Whether the widget is minimized.</param>
        /// <param name="widget">Widget object that is created.</param>
        /// <returns>True if the widget is created.</returns>
        public bool Create(string controlUrl, long columnId, long order_by, bool isMinimized, out WidgetData widget)
        {
            widget = new WidgetData();
            // Runs on its own connection before the insert, so the widgets at order_by and after
            // move down one place first. For example, inserting at 2 into orders 0,1,2,3 changes
            // them to 0,1,3,4.
            Shift(columnId, order_by, true);
            using (CreateConnection())
            {
                using (SqlCommand cmd = CreateDbCommand())
                {
                    cmd.CommandText = "EXEC cms_getnexttableid 'widgets', @newvalue = @rowid output;";
                    cmd.CommandText += "INSERT INTO widgets (id, control_url, column_id, order_by, is_minimized) VALUES (@rowid, @control_url, @column_id, @order_by, @is_minimized);";
                    cmd.Parameters.Add("@control_url", SqlDbType.NVarChar, 256).Value = controlUrl;
                    cmd.Parameters.Add("@column_id", SqlDbType.BigInt).Value = columnId;
                    cmd.Parameters.Add("@order_by", SqlDbType.BigInt).Value = order_by;
                    // A bool is sent as BigInt, which the provider converts to 1 or 0.
                    cmd.Parameters.Add("@is_minimized", SqlDbType.BigInt).Value = isMinimized;
                    // @user_id is added but never used in the SQL text.
                    cmd.Parameters.Add("@user_id", SqlDbType.BigInt).Value = 0;
                    cmd.Parameters.Add("@rowid", SqlDbType.BigInt).Direction = ParameterDirection.Output;
                    cmd.ExecuteNonQuery();

                    widget.ID = (long)cmd.Parameters["@rowid"].Value;
                    widget.ControlURL = controlUrl;
                    widget.ColumnID = columnId;
                    widget.Order = order_by;
                    widget.Minimized = isMinimized;
                }
            }
            return true;
        }

        /// <summary>
        /// Updates a widget.
        /// </summary>
        /// <param name="widget">Widget to update.</param>
        /// <param name="columnId">New column ID.</param>
        /// <param name="order_by">New order in new column.</param>
        /// <param name="isMinimized">Whether the widget is minimized.</param>
        /// <returns>True if successful, false if an error has occured.</returns>
        public bool Update(WidgetData widget, long columnId, long order_by, bool isMinimized)
        {
            // Shifting happens only when the position changes; a change to the minimized flag
            // alone updates just that row.
            if (columnId != widget.ColumnID || order_by != widget.Order)
            {
                // Closes the gap left at the old position. For example, moving out of order 2
                // changes orders 3 and 4 to 2 and 3.
                this.Shift(widget.ColumnID, widget.Order + 1, false); //Shift the old rows up.
                // Makes room at the new position. The widget itself is still in the table at this
                // point, so if it is in the same column it is shifted too, before the UPDATE below
                // sets its final position.
                this.Shift(columnId, order_by, true);                 //Shift the new rows down.
            }
            
            using (CreateConnection())
            {
                using (SqlCommand cmd = CreateDbCommand())
                {
                    cmd.CommandText = "UPDATE widgets SET column_id = @column_id, order_by = @order_by, is_minimized = @is_minimized WHERE id = @id";
                    cmd.Parameters.Add("@column_id", SqlDbType.BigInt).Value = columnId;
                    cmd.Parameters.Add("@is_minimized", SqlDbType.BigInt).Value = isMinimized;
                    cmd.Parameters.Add("@order_by", SqlDbType.BigInt).Value = order_by;
                    cmd.Parameters.Add("@id", SqlDbType.BigInt).Value = widget.ID;

                    cmd.ExecuteNonQuery();
                }
            }
            
            return true;
        }

        /// <summary>
        /// Retrieves all widgets.
        /// </summary>
        /// <param name="columnId">Column ID to get widgets from.</param>
        /// <returns>An array of Widget objects.</returns>
        public WidgetData[] FindAll(long columnId)
        {
            List<WidgetData> result = new List<WidgetData>();
            using (CreateConnection())
            {
                using (SqlCommand cmd = CreateDbCommand())
                {
                    // Rows come back in order_by order, which is the display order within the
                    // column.
                    cmd.CommandText = "SELECT id, control_url, order_by, is_minimized FROM widgets WHERE column_id = @column_id ORDER BY order_by ASC;";
                    cmd.Parameters.Add("@column_id", SqlDbType.BigInt).Value = columnId;
                    cmd.CommandType = CommandType.Text;
                    cmd.CommandTimeout = 20;
                    SqlDataReader reader = cmd.ExecuteReader();
                    try
                    {
                        while (reader.Read())
                        {
                            WidgetData widget = new WidgetData();
                            widget.ID = reader.GetInt64(reader.GetOrdinal("id"));
                            widget.ControlURL = reader.GetString(reader.GetOrdinal("control_url"));
                            widget.Order = reader.GetInt64(reader.GetOrdinal("order_by"));
                            widget.ColumnID = columnId;
                            widget.Minimized = reader.GetBoolean(reader.GetOrdinal("is_minimized"));
                            result.Add(widget);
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
        /// Gets a widget.
        /// </summary>
        /// <param name="id">Widget ID to get</param>
        /// <param name="widget">Widget object that is filled out when the widget is found.</param>
        /// <returns>True if widget is found, false otherwise.</returns>
        public bool FindByID(long id, out WidgetData widget)
        {
            widget = new WidgetData();
            using (CreateConnection())
            {
                using (SqlCommand cmd = CreateDbCommand())
                {
                    cmd.CommandText = "SELECT control_url, column_id, order_by, is_minimized FROM widgets WHERE id = @id;";
                    cmd.Parameters.Add("@id", SqlDbType.BigInt).Value = id;
                    cmd.CommandType = CommandType.Text;
                    cmd.CommandTimeout = 20;
                    SqlDataReader reader = cmd.ExecuteReader();
                    try
                    {
                        if (reader.Read())
                        {
                            widget.ID = id;
                            widget.ControlURL = reader.GetString(reader.GetOrdinal("control_url"));
                            widget.ColumnID = reader.GetInt64(reader.GetOrdinal("column_id"));
                            widget.Order = reader.GetInt64(reader.GetOrdinal("order_by"));
                            widget.Minimized = reader.GetBoolean(reader.GetOrdinal("is_minimized"));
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
            return false;
        }

        /// <summary>
        /// Removes a widget.
        /// </summary>
        /// <param name="widget">Widget to remove.</param>
        /// <returns>True if widget is found, false if an error has occured.</returns>
        public bool Remove(WidgetData widget)
        {
            bool removed;
            using (CreateConnection())
            {
                using (SqlCommand cmd = CreateDbCommand())
                {
                    cmd.CommandText = "DELETE FROM widgets WHERE id = @id;";
                    cmd.Parameters.Add("@id", SqlDbType.BigInt).Value = widget.ID;
                    removed = cmd.ExecuteNonQuery() > 0;
                }
            }

            // The shift runs only when a row was deleted, and without a transaction.
            if (removed)
            {
                this.Shift(widget.ColumnID, widget.Order, false);
            }
            return removed;
        }

        /// <summary>
        /// Shifts a widget up or down.
        /// </summary>
        /// <param name="columnId">Column ID to shift in.</param>
        /// <param name="order_by">Order ID of the first widget affected.</param>
        /// <param name="up">True increases the order, false decreases it.</param>
        private void Shift(long columnId, long order_by, bool up)
        {
            using (CreateConnection())
            {
                using (SqlCommand cmd = CreateDbCommand())
                {
                    // The + or - comes only from the bool argument, never from caller text, and
                    // both values are passed as parameters.
                    cmd.CommandText = "UPDATE widgets SET order_by = order_by " + (up ? "+" : "-") + " 1 WHERE order_by >= @order_by AND column_id = @column_id";
                    cmd.Parameters.Add("@column_id", SqlDbType.BigInt).Value = columnId;
                    cmd.Parameters.Add("@order_by", SqlDbType.BigInt).Value = order_by;
                    cmd.ExecuteNonQuery();
                }
            }
        }

        /// <summary>
        /// Duplicates a widget object.
        /// </summary>
        /// <param name="input">Object to duplicate.</param>
        /// <param name="listId">List ID to add the duplicate to.</param>
        /// <param name="output">The new duplicate object.</param>
        /// <returns>True if successful, false if an error has occured.</returns>
        public bool Duplicate(WidgetData input, long listId, out WidgetData output)
        {
            // The settings are read before Create, and are then written under the new widget's id.
            Dictionary<string, string> settings = input.GetAllSettings();

            // Keeps the source order; Create shifts the widgets already in the target list to make
            // room.
            if (this.Create(input.ControlURL, listId, input.Order, input.Minimized, out output))
            {
                WidgetSettingsModel settingsDal = new WidgetSettingsModel();
                foreach (KeyValuePair<string, string> setting in settings)
                {
                    settingsDal.Set(output.ID, setting.Key, setting.Value);
                }

                return true;
            }

            return false;
        }

        #endregion
    }
}
