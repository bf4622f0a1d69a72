using System.IO;
using System.Text.RegularExpressions;
using System.Web.UI;
using System.Web.UI.WebControls;
using Xunit;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo.Tests
{
    public class GridViewTests
    {
        /// <summary>
        /// The ZenteTo grid bound to two items renders them as two rows under a header, inside its
        /// zenteto-gridview wrapper with the posted-back sort state.
        /// </summary>
        [Fact]
        public void TheGridRendersTwoRows()
        {
            var page = new Page();
            var grid = new GridView { ID = "grid", AutoGenerateColumns = false };
            grid.Columns.Add(new BoundField { HeaderText = "Title", DataField = "Title" });
            page.Controls.Add(grid);
            grid.DataSource = new[] { new { Title = "First" }, new { Title = "Second" } };
            grid.DataBind();

            var html = new StringWriter();
            grid.RenderControl(new HtmlTextWriter(html));
            string markup = html.ToString();

            Assert.Contains("<div class=\"zenteto-control zenteto-gridview\">", markup);
            Assert.Contains("zenteto-gridview-sortingdata", markup);
            Assert.Contains("<th", markup);
            Assert.Equal(2, Regex.Matches(markup, "<td>(First|Second)</td>").Count);
            Assert.True(markup.IndexOf("First") < markup.IndexOf("Second"));
        }
    }
}
