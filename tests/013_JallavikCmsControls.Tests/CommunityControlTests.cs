/*
 * Drives two community controls directly. MessageBoard's link conversion is reached through a
 * subclass that exposes ConvertURLs. A MicroMessaging entry is rendered inside a hosted site page,
 * and the test checks that the member's display name reaches the HTML as escaped text.
 */
using Jallavik.Cms.Tests.Site;
using Xunit;

namespace Jallavik.Cms.Controls.Tests
{
    /// <summary>The community family's jobs through the controls themselves (out of the build until the controls are in).</summary>
    public class CommunityControlTests
    {
        /// <summary>
        /// A subclass only so that ConvertURLs can be called through a public method.
        /// </summary>
        private class MessageBoardText : MessageBoard
        {
            public string Links(string text) { return ConvertURLs(text); }
        }

        [Fact]
        public void MessageBoardEntryTurnsAddressesIntoLinks()
        {
            string html = new MessageBoardText().Links("see http://example.org/a or mail ann@example.org");

            Assert.Contains("<a href=\"http://example.org/a\"", html);
            Assert.Contains("href=\"mailto:ann@example.org\"", html);
        }

        /// <summary>A micro-message entry of the built-in display, drawn in the site (HostedSite), its settings in memory.</summary>
        [Fact]
        public void MicroMessageEntryShowsTheMembersDisplayNameAsText()
        {
            // The page calls the non-public AddMessage through reflection on a MicroMessaging with
            // only its profile template set. It passes a member whose display name is markup, with
            // null as the second argument.
            const string EntryPage = @"<%@ Page Language=""C#"" %><%= typeof(Jallavik.Cms.Controls.MicroMessaging).GetMethod(""AddMessage"", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance)
                .Invoke(new Jallavik.Cms.Controls.MicroMessaging { TemplateUserProfile = ""profile.aspx"" }, new object[] { new Jallavik.Cms.MicroMessageData { UserId = 7, DisplayName = ""<b>Ann</b>"", UserAvatar = ""ann.gif"", MessageText = ""hi"" }, null }) %>";
            // The same pair of mapTo strings that HandlerTests uses to keep the site's settings in
            // memory.
            HostedSite site = HostedSite.Start(new[] { "mapTo=\"Jallavik.Cms.Site.EkSite, Jallavik.Cms.Site\"", "mapTo=\"" + typeof(InMemorySite).FullName + ", " + typeof(InMemorySite).Assembly.GetName().Name + "\"" }, "entry.aspx", EntryPage);

            SiteResponse entry = site.Request("GET", "/entry.aspx");

            Assert.True(entry.Status == 200, entry.Text);
            // The name must appear HTML-encoded just before the link closes, so its <b> tags show
            // as text.
            Assert.Contains("&lt;b&gt;Ann&lt;/b&gt;</a>", entry.Text);
        }
    }
}
