/*
 * Defines a typed DataSet with one table, Content, whose rows are ContentRow objects with one
 * typed property per column. The constructor adds the table and ContentDataTable defines its 21
 * columns. The table's two overrides make every new row a ContentRow, so a row reached through
 * Content can be cast to ContentRow and read by property instead of by column name.
 */
namespace Jallavik.Cms.Controls
{
    using System;
    using System.Data;

    /// <summary>
    /// Typed data set of content items (one table, Content) that the list controls hand to data
    /// binding (IListSource, IDataSource): a row per item, in the form a typed DataSet's generator
    /// gives, with the columns the controls fill.
    /// </summary>
    [Serializable]
    public class ContentItem : DataSet
    {
        /// <summary>
        /// The table is added here, so Content finds it on every instance made with this
        /// constructor. DataSetName becomes the root element name when the set is written as XML.
        /// </summary>
        public ContentItem()
        {
            DataSetName = "ContentItem";
            Tables.Add(new ContentDataTable());
        }

        public ContentDataTable Content
        {
            // Looks the table up by name on every call. The cast holds because the constructor
            // stored a ContentDataTable under exactly this name.
            get { return (ContentDataTable)Tables["Content"]; }
        }

        public class ContentDataTable : DataTable
        {
            /// <summary>
            /// The name passed to the base is the table name that the Content property looks up, so
            /// the two strings must stay equal.
            /// </summary>
            public ContentDataTable()
                : base("Content")
            {
                // The order in which columns are added fixes the order of a row's ItemArray
                // values. The typed properties below read by column name, not by position, so
                // reordering these lines does not affect them.
                Columns.Add("ID", typeof(long));
                Columns.Add("Title", typeof(string));
                Columns.Add("QuickLink", typeof(string));
                Columns.Add("Teaser", typeof(string));
                Columns.Add("Html", typeof(string));
                Columns.Add("Hyperlink", typeof(string));
                Columns.Add("Comment", typeof(string));
                Columns.Add("DateModified", typeof(DateTime));
                // Each DateTime column has a string twin named Display plus the column name.
                // Nothing in this type derives the text from the date, so whatever fills a row
                // must set both, or the Display column stays DBNull.
                Columns.Add("DisplayDateModified", typeof(string));
                Columns.Add("StartDate", typeof(DateTime));
                Columns.Add("DisplayStartDate", typeof(string));
                Columns.Add("EndDate", typeof(DateTime));
                Columns.Add("DisplayEndDate", typeof(string));
                Columns.Add("EndDateAction", typeof(long));
                Columns.Add("LastEditorFname", typeof(string));
                Columns.Add("LastEditorLname", typeof(string));
                Columns.Add("FolderID", typeof(long));
                Columns.Add("ContentStatus", typeof(string));
                Columns.Add("Language", typeof(long));
                Columns.Add("Image", typeof(string));
                Columns.Add("ImageThumbnail", typeof(string));
            }

            /// <summary>
            /// NewRowFromBuilder is what makes NewRow and row loading create ContentRow objects.
            /// GetRowType reports that same type to the table, which uses it when it builds arrays
            /// of rows. Without them, rows would be plain DataRow objects and casts to ContentRow
            /// would fail.
            /// </summary>
            protected override Type GetRowType()
            {
                return typeof(ContentRow);
            }

            protected override DataRow NewRowFromBuilder(DataRowBuilder builder)
            {
                return new ContentRow(builder);
            }
        }

        public class ContentRow : DataRow
        {
            /// <summary>
            /// The constructor is internal and needs the DataRowBuilder that only a DataTable
            /// supplies, so rows are obtained through the table's NewRow rather than built
            /// directly.
            /// </summary>
            internal ContentRow(DataRowBuilder builder)
                : base(builder)
            {
            }

            public long ID
            {
                // Each getter casts the stored object directly. A column never set holds DBNull,
                // so reading it through its property throws InvalidCastException. For columns that
                // may be empty, check IsNull with the column name first.
                get { return (long)this["ID"]; }
                set { this["ID"] = value; }
            }

            public string Title
            {
                get { return (string)this["Title"]; }
                set { this["Title"] = value; }
            }

            public string QuickLink
            {
                get { return (string)this["QuickLink"]; }
                set { this["QuickLink"] = value; }
            }

            public string Teaser
            {
                get { return (string)this["Teaser"]; }
                set { this["Teaser"] = value; }
            }

            public string Html
            {
                get { return (string)this["Html"]; }
                set { this["Html"] = value; }
            }

            public string Hyperlink
            {
                get { return (string)this["Hyperlink"]; }
                set { this["Hyperlink"] = value; }
            }

            public string Comment
            {
                get { return (string)this["Comment"]; }
                set { this["Comment"] = value; }
            }

            public DateTime DateModified
            {
                get { return (DateTime)this["DateModified"]; }
                set { this["DateModified"] = value; }
            }

            public string DisplayDateModified
            {
                get { return (string)this["DisplayDateModified"]; }
                set { this["DisplayDateModified"] = value; }
            }

            public DateTime StartDate
            {
                get { return (DateTime)this["StartDate"]; }
                set { this["StartDate"] = value; }
            }

            public string DisplayStartDate
            {
                get { return (string)this["DisplayStartDate"]; }
                set { this["DisplayStartDate"] = value; }
            }

            public DateTime EndDate
            {
                get { return (DateTime)this["EndDate"]; }
                set { this["EndDate"] = value; }
            }

            public string DisplayEndDate
            {
                get { return (string)this["DisplayEndDate"]; }
                set { this["DisplayEndDate"] = value; }
            }

            public long EndDateAction
            {
                get { return (long)this["EndDateAction"]; }
                set { this["EndDateAction"] = value; }
            }

            public string LastEditorFname
            {
                get { return (string)this["LastEditorFname"]; }
                set { this["LastEditorFname"] = value; }
            }

            public string LastEditorLname
            {
                get { return (string)this["LastEditorLname"]; }
                set { this["LastEditorLname"] = value; }
            }

            public long FolderID
            {
                get { return (long)this["FolderID"]; }
                set { this["FolderID"] = value; }
            }

            public string ContentStatus
            {
                get { return (string)this["ContentStatus"]; }
                set { this["ContentStatus"] = value; }
            }

            public long Language
            {
                get { return (long)this["Language"]; }
                set { this["Language"] = value; }
            }

            public string Image
            {
                get { return (string)this["Image"]; }
                set { this["Image"] = value; }
            }

            public string ImageThumbnail
            {
                get { return (string)this["ImageThumbnail"]; }
                set { this["ImageThumbnail"] = value; }
            }
        }
    }
}
