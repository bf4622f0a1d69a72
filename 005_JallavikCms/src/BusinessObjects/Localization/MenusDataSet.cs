// Typed DataSet in the form the DataSet designer generates, with the tables, columns, rows and
// adapter methods that the menu localization (LocalizableMenu, LocalizableMenuItem) uses.
namespace Jallavik.Cms
{
    using System;
    using System.Data;

    [Serializable]
    [System.ComponentModel.DesignerCategory("code")]
    public partial class MenusDataSet : DataSet
    {
        /// <summary>
        /// Registers the two typed tables under their TableName values. Nothing links an item row's
        /// MenuID to a menu row, so the two tables are filled and checked on their own.
        /// </summary>
        public MenusDataSet()
        {
            DataSetName = "MenusDataSet";
            Tables.Add(new MenuLocalizationTableDataTable());
            Tables.Add(new MenuItemLocalizationTableDataTable());
        }

        /// <summary>A menu's name and description in one language.</summary>
        [Serializable]
        public partial class MenuLocalizationTableDataTable : TypedTableBase<MenuLocalizationTableRow>
        {
            /// <summary>
            /// MenuID is the primary key. It is what FindByMenuID searches, and adding a second row
            /// with the same MenuID throws a ConstraintException. A Fill into a table that already
            /// holds a row with that key refreshes that row instead of adding one.
            /// </summary>
            public MenuLocalizationTableDataTable()
            {
                TableName = "MenuLocalizationTable";
                DataColumn id = Columns.Add("MenuID", typeof(long));
                Columns.Add("MenuName", typeof(string));
                Columns.Add("MenuDescription", typeof(string));
                PrimaryKey = new[] { id };
            }

            /// <summary>
            /// Binary deserialization of the Serializable table calls this constructor to rebuild
            /// the columns and rows from the stream.
            /// </summary>
            protected MenuLocalizationTableDataTable(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context)
                : base(info, context)
            {
            }

            /// <summary>
            /// Same value as Rows.Count. Together with the indexer below it lets callers walk the
            /// rows by position.
            /// </summary>
            public int Count
            {
                get { return Rows.Count; }
            }

            /// <summary>
            /// An index outside 0 to Count - 1 throws from Rows before the cast runs.
            /// </summary>
            public MenuLocalizationTableRow this[int index]
            {
                get { return (MenuLocalizationTableRow)Rows[index]; }
            }

            /// <summary>
            /// The values go into ItemArray in column order (MenuID, MenuName, MenuDescription).
            /// The row is added at once, so a duplicate MenuID throws here.
            /// </summary>
            public MenuLocalizationTableRow AddMenuLocalizationTableRow(long MenuID, string MenuName, string MenuDescription)
            {
                MenuLocalizationTableRow row = (MenuLocalizationTableRow)NewRow();
                row.ItemArray = new object[] { MenuID, MenuName, MenuDescription };
                Rows.Add(row);
                return row;
            }

            /// <summary>
            /// Rows.Find uses the primary-key index and returns null when no row has the id, so
            /// callers must check the result.
            /// </summary>
            public MenuLocalizationTableRow FindByMenuID(long MenuID)
            {
                return (MenuLocalizationTableRow)Rows.Find(MenuID);
            }

            /// <summary>
            /// DataTable calls this when it needs an empty table of the same type, as in Clone and
            /// Copy. This keeps copies typed.
            /// </summary>
            protected override DataTable CreateInstance()
            {
                return new MenuLocalizationTableDataTable();
            }

            /// <summary>
            /// NewRow builds its row through this method. That is why the casts to
            /// MenuLocalizationTableRow in the add method and the indexer hold.
            /// </summary>
            protected override DataRow NewRowFromBuilder(DataRowBuilder builder)
            {
                return new MenuLocalizationTableRow(builder);
            }

            /// <summary>
            /// DataTable uses this type when it creates arrays of rows, for example the results of
            /// Select.
            /// </summary>
            protected override Type GetRowType()
            {
                return typeof(MenuLocalizationTableRow);
            }
        }

        public partial class MenuLocalizationTableRow : DataRow
        {
            internal MenuLocalizationTableRow(DataRowBuilder builder)
                : base(builder)
            {
            }

            public long MenuID
            {
                get { return (long)this["MenuID"]; }
                set { this["MenuID"] = value; }
            }

            /// <summary>
            /// Casting DBNull to string throws InvalidCastException, so a row whose MenuName is
            /// null must be checked with IsMenuNameNull before this getter is read.
            /// </summary>
            public string MenuName
            {
                get { return (string)this["MenuName"]; }
                set { this["MenuName"] = value; }
            }

            /// <summary>
            /// Like MenuName, a null description throws on read. Check it with
            /// IsMenuDescriptionNull first.
            /// </summary>
            public string MenuDescription
            {
                get { return (string)this["MenuDescription"]; }
                set { this["MenuDescription"] = value; }
            }

            /// <summary>
            /// True when the stored procedure returned NULL for the name. This is the guard for the
            /// MenuName getter.
            /// </summary>
            public bool IsMenuNameNull()
            {
                return IsNull("MenuName");
            }

            public bool IsMenuDescriptionNull()
            {
                return IsNull("MenuDescription");
            }
        }

        /// <summary>A menu item's title and description in one language.</summary>
        [Serializable]
        public partial class MenuItemLocalizationTableDataTable : TypedTableBase<MenuItemLocalizationTableRow>
        {
            /// <summary>
            /// The column order (title, description, ID, language, MenuID) is the order
            /// AddMenuItemLocalizationTableRow writes its ItemArray in. This table has no primary
            /// key, so rows with the same ID are all kept and can only be reached by position.
            /// </summary>
            public MenuItemLocalizationTableDataTable()
            {
                TableName = "MenuItemLocalizationTable";
                Columns.Add("ItemTitle", typeof(string));
                Columns.Add("ItemDescription", typeof(string));
                Columns.Add("ID", typeof(long));
                Columns.Add("ContentLanguage", typeof(int));
                Columns.Add("MenuID", typeof(long));
            }

            /// <summary>
            /// Binary deserialization calls this constructor to rebuild the table from the stream.
            /// </summary>
            protected MenuItemLocalizationTableDataTable(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context)
                : base(info, context)
            {
            }

            public int Count
            {
                get { return Rows.Count; }
            }

            public MenuItemLocalizationTableRow this[int index]
            {
                get { return (MenuItemLocalizationTableRow)Rows[index]; }
            }

            /// <summary>
            /// ItemArray follows the column order above, so ID and MenuID are the third and fifth
            /// values, not the first as in the menu table.
            /// </summary>
            public MenuItemLocalizationTableRow AddMenuItemLocalizationTableRow(string ItemTitle, string ItemDescription, long ID, int ContentLanguage, long MenuID)
            {
                MenuItemLocalizationTableRow row = (MenuItemLocalizationTableRow)NewRow();
                row.ItemArray = new object[] { ItemTitle, ItemDescription, ID, ContentLanguage, MenuID };
                Rows.Add(row);
                return row;
            }

            protected override DataTable CreateInstance()
            {
                return new MenuItemLocalizationTableDataTable();
            }

            protected override DataRow NewRowFromBuilder(DataRowBuilder builder)
            {
                return new MenuItemLocalizationTableRow(builder);
            }

            protected override Type GetRowType()
            {
                return typeof(MenuItemLocalizationTableRow);
            }
        }

        public partial class MenuItemLocalizationTableRow : DataRow
        {
            internal MenuItemLocalizationTableRow(DataRowBuilder builder)
                : base(builder)
            {
            }

            public string ItemTitle
            {
                get { return (string)this["ItemTitle"]; }
                set { this["ItemTitle"] = value; }
            }

            public string ItemDescription
            {
                get { return (string)this["ItemDescription"]; }
                set { this["ItemDescription"] = value; }
            }

            /// <summary>
            /// Reads and writes the "ID" column, which holds the menu item's own id.
            /// </summary>
            public long id
            {
                get { return (long)this["ID"]; }
                set { this["ID"] = value; }
            }

            /// <summary>
            /// The id of the menu the item belongs to, as the stored procedure returned it.
            /// </summary>
            public long MenuID
            {
                get { return (long)this["MenuID"]; }
                set { this["MenuID"] = value; }
            }

            /// <summary>
            /// True when the title came back NULL. Reading ItemTitle on such a row throws
            /// InvalidCastException.
            /// </summary>
            public bool IsItemTitleNull()
            {
                return IsNull("ItemTitle");
            }

            public bool IsItemDescriptionNull()
            {
                return IsNull("ItemDescription");
            }
        }
    }
}

namespace Jallavik.Cms.MenusDataSetTableAdapters
{
    using System.Configuration;
    using System.Data;
    using System.Data.SqlClient;

    /// <summary>Base of the menu adapters: each method runs one stored procedure.</summary>
    [System.ComponentModel.DesignerCategory("code")]
    public abstract class MenusTableAdapter : System.ComponentModel.Component
    {
        /// <summary>
        /// Copied once from the settings. Each call below opens its own connection with it, so an
        /// adapter holds no open connection between calls.
        /// </summary>
        private readonly string connectionString;

        /// <summary>
        /// A null settings object throws a NullReferenceException here, when the adapter is built,
        /// not later at the first call.
        /// </summary>
        protected MenusTableAdapter(ConnectionStringSettings connectionStringSettings)
        {
            connectionString = connectionStringSettings.ConnectionString;
        }

        protected SqlCommand Procedure(SqlConnection connection, string name, params object[] nameValuePairs)
        {
            SqlCommand command = new SqlCommand(name, connection);
            command.CommandType = CommandType.StoredProcedure;
            for (int i = 0; i < nameValuePairs.Length; i += 2)
            {
                command.Parameters.AddWithValue((string)nameValuePairs[i], nameValuePairs[i + 1] ?? System.DBNull.Value);
            }
            return command;
        }

        /// <summary>
        /// SqlDataAdapter.Fill opens and closes the connection itself. Rows are added to the table
        /// that is passed in, which is returned with its typed class kept through T.
        /// </summary>
        protected T Fill<T>(T table, string procedure, params object[] nameValuePairs) where T : DataTable
        {
            using (SqlConnection connection = new SqlConnection(connectionString))
            using (SqlDataAdapter adapter = new SqlDataAdapter(Procedure(connection, procedure, nameValuePairs)))
            {
                adapter.Fill(table);
            }
            return table;
        }

        /// <summary>
        /// When scalar is true, ExecuteScalar returns the first column of the first row, or null
        /// when no row comes back. When it is false, the result is ExecuteNonQuery's row count,
        /// boxed as int.
        /// </summary>
        protected object Execute(bool scalar, string procedure, params object[] nameValuePairs)
        {
            using (SqlConnection connection = new SqlConnection(connectionString))
            using (SqlCommand command = Procedure(connection, procedure, nameValuePairs))
            {
                // Unlike Fill, a command run directly needs the connection opened first. The using
                // blocks close it again, even when the call throws.
                connection.Open();
                return scalar ? command.ExecuteScalar() : command.ExecuteNonQuery();
            }
        }
    }

    /// <summary>Reads and writes menus' names and descriptions per language.</summary>
    public class MenuLocalizationTableAdapter : MenusTableAdapter
    {
        public MenuLocalizationTableAdapter(ConnectionStringSettings connectionStringSettings)
            : base(connectionStringSettings)
        {
        }

        /// <summary>The menus of a language that a user may read, for export.</summary>
        public virtual MenusDataSet.MenuLocalizationTableDataTable GetDataForTranslation(int sourceLanguageId, int contentLanguage, long userId, int uniqueId)
        {
            // The stored procedure decides which menus the user may read. The adapter only passes
            // the four values along.
            return Fill(new MenusDataSet.MenuLocalizationTableDataTable(), "l10n_Menu_GetDataForTranslation",
                "@SourceLanguage", sourceLanguageId, "@ContentLanguage", contentLanguage, "@UserID", userId, "@UniqueID", uniqueId);
        }

        /// <summary>The menus that a user may edit (any language).</summary>
        public virtual MenusDataSet.MenuLocalizationTableDataTable GetMenusPermitted(long userId, int uniqueId)
        {
            return Fill(new MenusDataSet.MenuLocalizationTableDataTable(), "l10n_Menu_GetMenusPermitted",
                "@UserID", userId, "@UniqueID", uniqueId);
        }

        /// <summary>A menu in one language (no row when the menu has none in it).</summary>
        public virtual MenusDataSet.MenuLocalizationTableDataTable GetDataByID(long menuId, int languageId)
        {
            // An empty table, not null, comes back when the menu has no row in the language.
            return Fill(new MenusDataSet.MenuLocalizationTableDataTable(), "l10n_Menu_GetDataByID",
                "@MenuID", menuId, "@ContentLanguage", languageId);
        }

        /// <summary>Writes a menu's translated name and description, adding the language's menu row if needed.</summary>
        public virtual int UpdateTranslatedMenu(long menuId, string menuName, string menuDescription, int sourceLanguageId, int targetLanguageId, string firstName, string lastName, long userId)
        {
            // The cast holds because Execute(false) returns the boxed int from ExecuteNonQuery,
            // which is the row count the server reports.
            return (int)Execute(false, "l10n_Menu_UpdateTranslatedMenu",
                "@MenuID", menuId, "@MenuName", menuName, "@MenuDescription", menuDescription,
                "@SourceLanguage", sourceLanguageId, "@TargetLanguage", targetLanguageId,
                "@FirstName", firstName, "@LastName", lastName, "@UserID", userId);
        }
    }

    /// <summary>Reads and writes menu items' titles and descriptions per language.</summary>
    public class MenuItemLocalizationTableAdapter : MenusTableAdapter
    {
        public MenuItemLocalizationTableAdapter(ConnectionStringSettings connectionStringSettings)
            : base(connectionStringSettings)
        {
        }

        /// <summary>The menu items of a language, for export.</summary>
        public virtual MenusDataSet.MenuItemLocalizationTableDataTable GetDataByContentLanguage(int contentLanguage)
        {
            // Every item of the language is returned, in whatever order the procedure gives.
            return Fill(new MenusDataSet.MenuItemLocalizationTableDataTable(), "l10n_MenuItem_GetDataByContentLanguage",
                "@ContentLanguage", contentLanguage);
        }

        /// <summary>The id of the menu that holds an item in a language.</summary>
        public virtual object GetMenuID(long itemId, int languageId)
        {
            // The result is null when no row matches and DBNull when the menu id is NULL. Callers
            // must check for both before converting it to long.
            return Execute(true, "l10n_MenuItem_GetMenuID", "@ID", itemId, "@ContentLanguage", languageId);
        }

        /// <summary>Writes a menu item's translated title and description.</summary>
        public virtual int UpdateTranslatedMenuItem(long itemId, string itemTitle, string itemDescription, int sourceLanguageId, int targetLanguageId)
        {
            // The row count comes back as an int, just as it does for UpdateTranslatedMenu.
            return (int)Execute(false, "l10n_MenuItem_UpdateTranslatedMenuItem",
                "@ID", itemId, "@ItemTitle", itemTitle, "@ItemDescription", itemDescription,
                "@SourceLanguage", sourceLanguageId, "@TargetLanguage", targetLanguageId);
        }
    }
}
