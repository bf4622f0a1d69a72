namespace Jallavik.Cms.Controls
{
    using System;
    using System.Data;

    /// <summary>
    /// Typed data set of an index search's results (one table, Content) that IndexSearch hands to
    /// data binding: the content item's columns and the hit count of each result.
    /// </summary>
    [Serializable]
    public class IndexSearchItem : DataSet
    {
        public IndexSearchItem()
        {
            DataSetName = "IndexSearchItem";
            Tables.Add(new ContentDataTable());
        }

        public class ContentDataTable : ContentItem.ContentDataTable
        {
            public ContentDataTable()
            {
                Columns.Add("Hits", typeof(int));
            }

            protected override Type GetRowType()
            {
                return typeof(ContentRow);
            }

            protected override DataRow NewRowFromBuilder(DataRowBuilder builder)
            {
                return new ContentRow(builder);
            }
        }

        public class ContentRow : ContentItem.ContentRow
        {
            internal ContentRow(DataRowBuilder builder)
                : base(builder)
            {
            }

            public int Hits
            {
                get { return (int)this["Hits"]; }
                set { this["Hits"] = value; }
            }
        }
    }
}
