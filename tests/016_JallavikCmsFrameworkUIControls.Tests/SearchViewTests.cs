using System.Collections.Generic;
using System.Collections.Specialized;
using System.IO;
using System.Linq;
using System.Web.UI;
using System.Web.UI.WebControls;
using Xunit;

namespace Jallavik.Cms.Framework.UI.Controls.Tests
{
    public class SearchViewTests
    {
        /// <summary>
        /// The controller's update hands the results view the search model: the view binds it to its
        /// template, which renders the results' titles in their order.
        /// </summary>
        [Fact]
        public void ResultsViewRendersTheModelItIsUpdatedWith()
        {
            var view = new SiteSearchResultsView { ID = "results" };
            view.ItemTemplate = new CompiledBindableTemplateBuilder(container =>
            {
                var titles = new Literal();
                titles.DataBinding += (sender, e) =>
                    titles.Text = string.Join(",", ((SearchModel)DataBinder.GetDataItem(container)).Results.Select(result => result.Title));
                container.Controls.Add(titles);
            }, container => new OrderedDictionary());

            view.Update(new SearchModel
            {
                Results = new List<SiteSearchResultData> { new SiteSearchResultData { Title = "First" }, new SiteSearchResultData { Title = "Second" } }
            });

            var html = new StringWriter();
            view.RenderControl(new HtmlTextWriter(html));
            Assert.Contains("First,Second", html.ToString());
        }
    }
}
