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

    /// <summary>
    /// The widget host's settings, in an application domain of its own: once a test of the process has
    /// started an ASP.NET host, the test's own domain no longer behaves as the site's does.
    /// </summary>
    public class WidgetHostTests
    {
        static T InOwnDomain<T>(System.Func<Run, T> test)
        {
            var domain = System.AppDomain.CreateDomain("widget-host", null, System.AppDomain.CurrentDomain.SetupInformation);
            try { return test((Run)domain.CreateInstanceAndUnwrap(typeof(Run).Assembly.FullName, typeof(Run).FullName)); }
            finally { System.AppDomain.Unload(domain); }
        }

        public class Run : System.MarshalByRefObject
        {
            public string[] SaveAndLoad()
            {
                var host = new Jallavik.Cms.PageBuilder.WidgetHost();
                UserControl widget = new NewsWidget { Heading = "Sport", Count = 3, Tags = new List<string> { "a", "b" }, Colour = "red" };
                List<dataStore> settings;
                bool saved = host.SaveWidgetProperties(ref widget, out settings);
                string stored = dataStore.Serialize(settings);
                var widgetType = new WidgetTypeData { ControlURL = "News.ascx" };
                UserControl next = new NewsWidget();
                bool loaded = host.PopulateWidgetProperties(ref next, ref widgetType, stored);
                var read = (NewsWidget)next;
                return new[] { saved + " " + loaded, string.Join(",", settings.ConvertAll(s => s.Property)), read.Heading, read.Count.ToString(), string.Join(",", read.Tags) };
            }

            public string[] LoadOlderXml()
            {
                var host = new Jallavik.Cms.PageBuilder.WidgetHost();
                var widgetType = new WidgetTypeData { ControlURL = "News.ascx" };
                UserControl widget = new NewsWidget();
                // Each element the path finds is one item of the list.
                bool loaded = host.PopulateWidgetProperties(ref widget, ref widgetType, "<widget><Links><Url>/a</Url></Links><Links><Url>/b</Url></Links></widget>");
                var read = (NewsWidget)widget;
                return new[] { loaded.ToString(), string.Join(",", read.Links.ConvertAll(l => l.Url)), read.Heading, read.Count.ToString(), read.Colour };
            }
        }

        [Fact]
        public void HostSavesAWidgetsOwnSettingsAndLoadsThemIntoTheNextInstance()
        {
            // Only the widget's own settings are kept per widget.
            Assert.Equal(new[] { "True True", "Heading,Count,Tags,Links", "Sport", "3", "a,b" }, InOwnDomain(r => r.SaveAndLoad()));
        }

        [Fact]
        public void SettingsOfTheOlderXmlFormAreReadByPathAndDefaultsFillTheRest()
        {
            // The type has no settings, so its setting keeps its default (blue).
            Assert.Equal(new[] { "True", "/a,/b", "Latest news", "5", "blue" }, InOwnDomain(r => r.LoadOlderXml()));
        }
    }
}
