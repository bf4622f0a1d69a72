using System.Collections.Generic;
using System.Web.UI;
using Jallavik.Cms.Widget;
using Xunit;

namespace Jallavik.Cms.Widget.Tests
{
    /// <summary>A widget with settings of its own (kept per widget) and one of its type (kept for all).</summary>
    public class NewsWidget : UserControl
    {
        [WidgetDataMember("Latest news")]
        public string Heading { get; set; }

        [WidgetDataMember(5)]
        public int Count { get; set; }

        [WidgetDataMember]
        public List<string> Tags { get; set; }

        [GlobalWidgetData("blue")]
        public string Colour { get; set; }

        [WidgetDataMember(null, "//Links")]
        public List<Link> Links { get; set; }
    }

    public class Link
    {
        public string Url;
    }

    public class WidgetHostTests
    {
        [Fact]
        public void HostSavesAWidgetsOwnSettingsAndLoadsThemIntoTheNextInstance()
        {
            var host = new Jallavik.Cms.PageBuilder.WidgetHost();
            UserControl widget = new NewsWidget { Heading = "Sport", Count = 3, Tags = new List<string> { "a", "b" }, Colour = "red" };
            List<dataStore> settings;
            Assert.True(host.SaveWidgetProperties(ref widget, out settings));
            // Only the widget's own settings are kept per widget.
            Assert.Equal(new[] { "Heading", "Count", "Tags", "Links" }, settings.ConvertAll(s => s.Property));
            string stored = dataStore.Serialize(settings);

            var widgetType = new WidgetTypeData { ControlURL = "News.ascx" };
            UserControl next = new NewsWidget();
            Assert.True(host.PopulateWidgetProperties(ref next, ref widgetType, stored));
            var read = (NewsWidget)next;
            Assert.Equal("Sport", read.Heading);
            Assert.Equal(3, read.Count);
            Assert.Equal(new[] { "a", "b" }, read.Tags);
        }

        [Fact]
        public void SettingsOfTheOlderXmlFormAreReadByPathAndDefaultsFillTheRest()
        {
            var host = new Jallavik.Cms.PageBuilder.WidgetHost();
            var widgetType = new WidgetTypeData { ControlURL = "News.ascx" };
            UserControl widget = new NewsWidget();
            // Each element the path finds is one item of the list.
            Assert.True(host.PopulateWidgetProperties(ref widget, ref widgetType, "<widget><Links><Url>/a</Url></Links><Links><Url>/b</Url></Links></widget>"));
            var read = (NewsWidget)widget;
            Assert.Equal(new[] { "/a", "/b" }, read.Links.ConvertAll(l => l.Url));
            Assert.Equal("Latest news", read.Heading);
            Assert.Equal(5, read.Count);
            // The type has no settings, so its setting keeps its default.
            Assert.Equal("blue", read.Colour);
        }
    }
}
