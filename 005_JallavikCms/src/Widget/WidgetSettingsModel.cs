namespace Jallavik.Cms.Widget
{
    #region Namespace Imports

    using System.Data;
    using System.Data.SqlClient;
    using System.Collections.Generic;

    #endregion

    /// <summary>
    /// Stores settings for a widget as key and value pairs, one row for each widget_id and key.
    /// </summary>
    public class WidgetSettingsModel : BaseDataModel, IWidgetSettingsModel
    {
        #region Routines

        /// <summary>
        /// Creates a setting for a widget.
        /// </summary>
        /// <param name="widgetId">Widget ID to save setting to.</param>
        /// <param name="key">Key whom data is stored under.</param>
        /// <param name="value">Data to store.</param>
        public void Set(long widgetId, string key, string value)
        {
            using (CreateConnection())
            {
                using (SqlCommand cmd = CreateDbCommand())
                {
                    // The insert or update is a single batch but not atomic, so two calls at the
                    // same moment could both insert.
                    cmd.CommandText = "IF NOT EXISTS (SELECT TOP(1) widget_id FROM widget_settings WHERE [key] = @key AND widget_id = @widget_id) " +
                                        "INSERT INTO widget_settings (widget_id, [key], [value]) VALUES (@widget_id, @key, @value) " +
                                      "ELSE " +
                                        "UPDATE widget_settings SET [value] = @value WHERE [key] = @key AND widget_id = @widget_id;";
                    cmd.Parameters.Add("@widget_id", SqlDbType.BigInt).Value = widgetId;
                    // Keys are limited to 64 characters, while values use nvarchar(max) because
                    // the size is -1.
                    cmd.Parameters.Add("@key", SqlDbType.NVarChar, 64).Value = key;
                    cmd.Parameters.Add("@value", SqlDbType.NVarChar, -1).Value = value;
                    cmd.ExecuteNonQuery();
                }
            }
        }

        /// <summary>
        /// Retrieves a setting for a widget.
        /// </summary>
        /// <param name="widgetId">Widget ID to get setting from.</param>
        /// <param name="key">Key whom data is stored under.</param>
        /// <param name="value">Value stored is filled out.</param>
        /// <returns>True if retrieving data find the key, false otherwise.</returns>
        public bool Get(long widgetId, string key, out string value)
        {
            using (CreateConnection())
            {
                using (SqlCommand cmd = CreateDbCommand())
                {
                    cmd.CommandText = "SELECT [value] FROM widget_settings WHERE widget_id = @widget_id AND [key] = @key;";
                    cmd.Parameters.Add("@widget_id", SqlDbType.BigInt).Value = widgetId;
                    cmd.Parameters.Add("@key", SqlDbType.NVarChar, 64).Value = key;
                    // ExecuteScalar returns null when there is no row; a NULL stored in the
                    // database would come back as DBNull and fail the cast.
                    value = (string)cmd.ExecuteScalar();
                }
            }
            if (value == null)
            {
                // A missing key gives an empty string and false, so callers are never handed null.
                value = "";
                return false;
            }
            return true;
        }

        /// <summary>
        /// Retrieves all of the setttings for widget.
        /// </summary>
        /// <param name="widgetId">Widget ID to get settings from.</param>
        /// <returns>Dictionary of all the settings.</returns>
        public Dictionary<string, string> FindAll(long widgetId)
        {
            Dictionary<string, string> result = new Dictionary<string, string>();
            using (CreateConnection())
            {
                using (SqlCommand cmd = CreateDbCommand())
                {
                    cmd.CommandText = "SELECT [key], value FROM widget_settings WHERE widget_id = @widget_id;";
                    cmd.Parameters.Add("@widget_id", SqlDbType.BigInt).Value = widgetId;
                    cmd.CommandType = CommandType.Text;
                    cmd.CommandTimeout = 20;
                    SqlDataReader reader = cmd.ExecuteReader();
                    try
                    {
                        while (reader.Read())
                        {
                            // Both columns are read as strings, so a NULL value throws;
                            // Dictionary.Add would also throw if the same key appeared twice.
                            result.Add(reader.GetString(reader.GetOrdinal("key")), reader.GetString(reader.GetOrdinal("value")));
                        }
                    }
                    finally
                    {
                        reader.Close();
                    }
                }
            }
            return result;
        }

        #endregion
    }
}
