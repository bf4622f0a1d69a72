/*
 * Keeps one widget_types row per widget type and reads the rows back as WidgetTypeData arrays.
 * Create and Update share AddFields for the five editable columns. Every read goes through Find,
 * which binds at most one @value parameter and maps rows by column name in the order the query
 * sorts them. SyncWidgetsDirectory walks a widgets folder and, using FindByControlURL and Create,
 * adds a type for each control file that has no row yet. Remove clears the type's rows in both
 * link tables before deleting the type, and ResetWireframeWidgetAssociations rebuilds a
 * wireframe's links from FindAll.
 */
namespace Jallavik.Cms.Widget
{
    #region Namespace Imports

    using System;
    using System.Collections.Generic;
    using System.Data;
    using System.Data.SqlClient;
    using System.IO;
    using Jallavik.Cms.Common;
    using Jallavik.Cms.Personalization;

    #endregion

    /// <summary>
    /// The widget types: one row of widget_types (the columns WireframeModel reads, and the widget space
    /// scope) for each widget control under the site's widgets folder; widget spaces list their types in
    /// widget_space_to_widget_type.
    /// </summary>
    public class WidgetTypeModel : BaseDataModel, IWidgetTypeModel
    {
        #region Properties

        /// <summary>
        /// Columns read into a WidgetTypeData.
        /// </summary>
        const string _columns = "widget_types.id, title, button_text, control_url, settings, active, scope";

        #endregion

        #region Routines

        /// <summary>
        /// Types created without a scope get the user widget space scope.
        /// </summary>
        public bool Create(string title, string buttonText, string controlUrl, string settings, bool active, out WidgetTypeData widgetType)
        {
            return this.Create(title, buttonText, controlUrl, settings, active, WidgetSpaceScope.User, out widgetType);
        }

        public bool Create(string title, string buttonText, string controlUrl, string settings, bool active, WidgetSpaceScope scope, out WidgetTypeData widgetType)
        {
            // Each command is built and run inside the disposable returned by CreateConnection;
            // every database method in this class follows the same pattern.
            using (CreateConnection())
            {
                using (SqlCommand cmd = CreateDbCommand())
                {
                    // This runs as one batch. The procedure writes the next id for widget_types
                    // into the output parameter @rowid, and the INSERT that follows in the same
                    // batch uses that value as the row's id.
                    cmd.CommandText = "EXEC cms_getnexttableid 'widget_types', @newvalue = @rowid output;";
                    cmd.CommandText += "INSERT INTO widget_types (id, title, button_text, control_url, settings, active, scope) VALUES (@rowid, @title, @button_text, @control_url, @settings, @active, @scope);";
                    AddFields(cmd, title, buttonText, controlUrl, settings, active);
                    cmd.Parameters.Add("@scope", SqlDbType.Int).Value = (int)scope;
                    // Declared as an output parameter so the value set by the procedure can be
                    // read back after the batch runs.
                    cmd.Parameters.Add("@rowid", SqlDbType.BigInt).Direction = ParameterDirection.Output;
                    cmd.ExecuteNonQuery();
                    // The returned data is built from the arguments rather than read back from the
                    // database; only the id comes from the database.
                    widgetType = new WidgetTypeData { ID = (long)cmd.Parameters["@rowid"].Value, Title = title, ButtonText = buttonText, ControlURL = controlUrl, Settings = settings, Active = active, Scope = scope };
                }
            }
            // Returns true whenever the batch ran; a database failure surfaces as an exception
            // rather than as false.
            return true;
        }

        public bool Update(long id, string title, string buttonText, string controlUrl, string settings, bool active)
        {
            using (CreateConnection())
            {
                using (SqlCommand cmd = CreateDbCommand())
                {
                    // Scope is not among the columns set, so a type keeps the scope it was created
                    // with.
                    cmd.CommandText = "UPDATE widget_types SET title = @title, button_text = @button_text, control_url = @control_url, settings = @settings, active = @active WHERE id = @id";
                    AddFields(cmd, title, buttonText, controlUrl, settings, active);
                    cmd.Parameters.Add("@id", SqlDbType.BigInt).Value = id;
                    // Returns false when no row has the id.
                    return cmd.ExecuteNonQuery() > 0;
                }
            }
        }

        public WidgetTypeData[] FindAll()
        {
            // Returns every type in every scope, sorted by title. The null value means Find binds
            // no parameter.
            return Find("SELECT " + _columns + " FROM widget_types ORDER BY title", null);
        }

        public WidgetTypeData[] FindAll(long widgetSpaceID)
        {
            // Returns the types linked to the widget space through widget_space_to_widget_type. In
            // _columns only the id carries its table name, so any change to that list must still
            // work against this join.
            return Find("SELECT " + _columns + " FROM widget_types JOIN widget_space_to_widget_type ON widget_space_to_widget_type.widget_type_id = widget_types.id " +
                        "WHERE widget_space_to_widget_type.widget_space_id = @value ORDER BY title", widgetSpaceID);
        }

        public WidgetTypeData[] FindAll(WidgetSpaceScope scope)
        {
            // The scope is bound as its int value, the same form in which Create writes the scope
            // column.
            return Find("SELECT " + _columns + " FROM widget_types WHERE scope = @value ORDER BY title", (int)scope);
        }

        /// <summary>
        /// The roles narrow nothing: every widget type of the scope is offered (the cache keeps one list a
        /// scope for them as well).
        /// </summary>
        public WidgetTypeData[] FindAll(WidgetSpaceScope scope, EkEnumeration.CmsRoleIds[] roles)
        {
            return this.FindAll(scope);
        }

        public bool FindByID(long id, out WidgetTypeData widgetType)
        {
            WidgetTypeData[] found = Find("SELECT " + _columns + " FROM widget_types WHERE id = @value", id);
            // Only the first row counts; an unknown id gives null and false.
            widgetType = found.Length > 0 ? found[0] : null;
            return widgetType != null;
        }

        public bool FindByControlURL(string url, out WidgetTypeData widgetType)
        {
            // Compares the stored control URL with the value exactly as given;
            // SyncWidgetsDirectory passes a bare file name such as News.ascx.
            WidgetTypeData[] found = Find("SELECT " + _columns + " FROM widget_types WHERE control_url = @value", url);
            widgetType = found.Length > 0 ? found[0] : null;
            return widgetType != null;
        }

        public bool Remove(long id)
        {
            using (CreateConnection())
            {
                using (SqlCommand cmd = CreateDbCommand())
                {
                    // Link rows in wireframe_to_widget_type and widget_space_to_widget_type are
                    // deleted first, so neither link table is left naming the removed id. All
                    // three deletes run as one batch.
                    cmd.CommandText = "DELETE FROM wireframe_to_widget_type WHERE widget_type_id = @id; DELETE FROM widget_space_to_widget_type WHERE widget_type_id = @id; DELETE FROM widget_types WHERE id = @id;";
                    cmd.Parameters.Add("@id", SqlDbType.BigInt).Value = id;
                    cmd.ExecuteNonQuery();
                }
            }
            // Returns true even when no row had the id.
            return true;
        }

        /// <summary>
        /// Each widget control (.ascx) in the folder that no widget type names yet becomes an active widget
        /// type, titled by its file name.
        /// </summary>
        public void SyncWidgetsDirectory(string virtualPath)
        {
            // The virtual path is mapped to a folder on disk. If that folder does not exist, the
            // table is left as it is.
            string folder = EkFunctions.TellaraMapPath(virtualPath);
            if (!Directory.Exists(folder))
            {
                return;
            }
            // Only .ascx files directly in the folder are read; subfolders are not searched.
            foreach (string file in Directory.GetFiles(folder, "*.ascx"))
            {
                // Types are keyed by the bare file name: a file ...\widgets\News.ascx gives the
                // control URL News.ascx, and News as both title and button text.
                string controlUrl = Path.GetFileName(file);
                WidgetTypeData widgetType;
                if (!this.FindByControlURL(controlUrl, out widgetType))
                {
                    string title = Path.GetFileNameWithoutExtension(file);
                    // New types are active, have empty settings and get the user scope. Rows that
                    // already exist are not changed, and types whose file has been removed are
                    // kept.
                    this.Create(title, title, controlUrl, string.Empty, true, out widgetType);
                }
            }
        }

        public void SyncWidgetsDirectory()
        {
            // Syncs the folder that the request information names as the widgets path.
            this.SyncWidgetsDirectory(RequestInformation.WidgetsPath);
        }

        /// <summary>
        /// The wireframe offers every widget type, each once.
        /// </summary>
        public void ResetWireframeWidgetAssociations(long wireframeId)
        {
            // All old links are removed first, so each type ends up linked exactly once. FindAll
            // with no argument covers every scope.
            var wireframes = new Jallavik.Cms.PageBuilder.WireframeModel();
            wireframes.RemoveAllWidgetTypeAssociations(wireframeId);
            foreach (WidgetTypeData widgetType in this.FindAll())
            {
                wireframes.AddWidgetTypeAssociation(wireframeId, widgetType.ID);
            }
        }

        /// <summary>
        /// Null strings are stored as empty strings. Settings is sent as NText without a length,
        /// and the other texts as NVarChar of 256.
        /// </summary>
        private static void AddFields(SqlCommand cmd, string title, string buttonText, string controlUrl, string settings, bool active)
        {
            cmd.Parameters.Add("@title", SqlDbType.NVarChar, 256).Value = title ?? string.Empty;
            cmd.Parameters.Add("@button_text", SqlDbType.NVarChar, 256).Value = buttonText ?? string.Empty;
            cmd.Parameters.Add("@control_url", SqlDbType.NVarChar, 256).Value = controlUrl ?? string.Empty;
            cmd.Parameters.Add("@settings", SqlDbType.NText).Value = settings ?? string.Empty;
            cmd.Parameters.Add("@active", SqlDbType.Bit).Value = active;
        }

        private WidgetTypeData[] Find(string sql, object value)
        {
            var result = new List<WidgetTypeData>();
            using (CreateConnection())
            {
                using (SqlCommand cmd = CreateDbCommand())
                {
                    cmd.CommandText = sql;
                    // With a null value no @value parameter is added, which suits the queries that
                    // have none.
                    if (value != null)
                    {
                        // AddWithValue infers the SQL type from the boxed value: a long binds as
                        // bigint, and a scope cast to int binds as int.
                        cmd.Parameters.AddWithValue("@value", value);
                    }
                    using (SqlDataReader reader = cmd.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            // Text columns go through Convert.ToString, so a database NULL reads
                            // as an empty string. The id and active columns use typed getters and
                            // must not be NULL. Scope is converted from its int to the enum
                            // without any range check.
                            result.Add(new WidgetTypeData
                            {
                                ID = reader.GetInt64(reader.GetOrdinal("id")),
                                Title = Convert.ToString(reader["title"]),
                                ButtonText = Convert.ToString(reader["button_text"]),
                                ControlURL = Convert.ToString(reader["control_url"]),
                                Settings = Convert.ToString(reader["settings"]),
                                Active = reader.GetBoolean(reader.GetOrdinal("active")),
                                Scope = (WidgetSpaceScope)Convert.ToInt32(reader["scope"])
                            });
                        }
                    }
                }
            }
            // Returns an empty array, never null, when no row matches.
            return result.ToArray();
        }

        #endregion
    }
}
