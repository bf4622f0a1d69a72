using System.IO;
using System.Web.UI;
using System.Web.UI.WebControls;
using Jallavik.Cms.Common;
using Xunit;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo.Tests
{
    public class GridSortTests
    {
        /// <summary>
        /// The grid marks the column of its sort field as the active one, in the sort's direction,
        /// leaves its other sortable columns in the default state, and writes its sort state for
        /// the next postback.
        /// </summary>
        [Fact]
        public void TheGridMarksTheColumnItSortsBy()
        {
            var page = new Page();
            var grid = new GridView { ID = "grid", AutoGenerateColumns = false };
            grid.Columns.Add(new BoundField { HeaderText = "Title", DataField = "Title", SortExpression = "Title" });
            grid.Columns.Add(new BoundField { HeaderText = "Date", DataField = "Date", SortExpression = "Date" });
            page.Controls.Add(grid);
            grid.ZenteToOrderByFieldText = "title";
            grid.ZenteToOrderByDirection = EkEnumeration.OrderByDirection.Descending;
            grid.DataSource = new[] { new { Title = "First", Date = "2020" } };
            grid.DataBind();

            var html = new StringWriter();
            grid.RenderControl(new HtmlTextWriter(html));
            string markup = html.ToString();

            Assert.Equal("zenteto-sortable-column ui-state-active zenteto-sort-descending", grid.Columns[0].HeaderStyle.CssClass);
            Assert.Equal("zenteto-sortable-column ui-state-default", grid.Columns[1].HeaderStyle.CssClass);
            Assert.Contains("class=\"zenteto-sort-expression\" value=\"Title\"", markup);
            Assert.Contains("&quot;OrderByFieldText&quot;:&quot;title&quot;", markup);
        }
    }
}
