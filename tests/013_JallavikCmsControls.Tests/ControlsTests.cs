using System.Xml;
using Jallavik.Cms.Controls;
using Xunit;

namespace Jallavik.Cms.Controls.Tests
{
    /// <summary>
    /// The content controls' own jobs, with no request (the controls' design-time path, which reads
    /// nothing from the CMS): a menu rendered from a given tree, the login control's refusal.
    /// </summary>
    public class ControlsTests
    {
        [Fact]
        public void MenuRendersTheGivenTreeThroughItsSampleXslt()
        {
            XmlDocument tree = new XmlDocument();
            tree.LoadXml("<MenuDataResult><Item><Title>Main</Title><Link>/</Link><Image></Image>"
                + "<Item><ItemTitle>Home</ItemTitle><ItemImage></ItemImage><ItemLink>/home.aspx</ItemLink><ItemType>Content</ItemType><ItemTarget>2</ItemTarget></Item>"
                + "<Item><ItemTitle>News</ItemTitle><ItemImage></ItemImage><ItemLink></ItemLink><ItemType>Submenu</ItemType>"
                + "<Menu><Title>News</Title><Link>/news.aspx</Link><Image></Image><Item><ItemTitle>Archive</ItemTitle><ItemImage></ItemImage><ItemLink>/archive.aspx</ItemLink><ItemType>Content</ItemType></Item></Menu></Item>"
                + "</Item></MenuDataResult>");
            Menu menu = new Menu();
            menu.XmlDoc = tree;

            menu.Fill();

            Assert.Contains("href=\"/home.aspx\"", menu.Text);
            Assert.Contains(">Home<", menu.Text);
            // The submenu's items are nested under it.
            Assert.True(menu.Text.IndexOf("News") < menu.Text.IndexOf("Archive"));
            Assert.Contains("href=\"/archive.aspx\"", menu.Text);
        }

        [Fact]
        public void BreadCrumbInDisplayOnlyModeWritesNoAnchor()
        {
            // Design time: three sample items, the last one unlinked.
            BreadCrumb crumb = new BreadCrumb { Mode = BreadCrumb.Modes.DisplayOnly, MaxItems = 4 };

            string html = crumb.GenerateTrail_HTML();

            Assert.Contains("Page2", html);
            Assert.DoesNotContain("<a", html);
        }

        [Fact]
        public void LoginRefusesAnEmptyUserName()
        {
            Login login = new Login { UserName = string.Empty, Password = "secret" };

            Assert.False(login.LogUserIn());
        }
    }
}
