/*
 * Typed data set that holds RSS feed items in a single table, _Item, with string Title, Link and
 * Description columns and a DateTime DatePosted column.
 */
namespace Jallavik.Cms.Controls
{
    using System;
    using System.Data;

    /// <summary>
    /// Typed data set of the RSS aggregator's items (one table, _Item) that it hands to data
    /// binding: title, link, description and posting date of each feed item.
    /// </summary>
    [Serializable]
    public class RssItem : DataSet
    {
        public RssItem()
        {
            DataSetName = "RssItem";
            Tables.Add(new _ItemDataTable());
        }

        public class _ItemDataTable : DataTable
        {
            public _ItemDataTable()
                : base("_Item")
            {
                Columns.Add("Title", typeof(string));
                Columns.Add("Link", typeof(string));
                Columns.Add("Description", typeof(string));
                Columns.Add("DatePosted", typeof(DateTime));
            }

            /// <summary>
            /// GetRowType and NewRowFromBuilder together make the table's NewRow return _ItemRow,
            /// so the typed properties are available on new rows.
            /// </summary>
            protected override Type GetRowType()
            {
                return typeof(_ItemRow);
            }

            protected override DataRow NewRowFromBuilder(DataRowBuilder builder)
            {
                return new _ItemRow(builder);
            }
        }

        public class _ItemRow : DataRow
        {
            internal _ItemRow(DataRowBuilder builder)
                : base(builder)
            {
            }

            public string Title
            {
                // Each getter casts the stored value, so reading a column that holds DBNull throws
                // InvalidCastException.
                get { return (string)this["Title"]; }
                set { this["Title"] = value; }
            }

            public string Link
            {
                get { return (string)this["Link"]; }
                set { this["Link"] = value; }
            }

            public string Description
            {
                get { return (string)this["Description"]; }
                set { this["Description"] = value; }
            }

            public DateTime DatePosted
            {
                get { return (DateTime)this["DatePosted"]; }
                set { this["DatePosted"] = value; }
            }
        }
    }
}
