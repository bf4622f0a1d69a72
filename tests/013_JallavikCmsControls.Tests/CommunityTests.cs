/*
 * Runs community markup through the site's own XSLT files with EkFunctions.XSLTransform. A forum
 * post is made absolute by one stylesheet and then filtered by another, and a community search
 * result is rendered as a member row. The stylesheets are read from the site project's
 * WorkArea/xslt folder, found relative to the test binaries.
 */
using System;
using System.IO;
using System.Xml.Xsl;
using Jallavik.Cms.Common;
using Xunit;

namespace Jallavik.Cms.Controls.Tests
{
    /// <summary>The community family's jobs that run without SQL Server: a forum post's filtering and community search results, through the site's XSLT files.</summary>
    public class CommunityTests
    {
        private static string SiteXslt(string name)
        {
            // Five levels up from the test binaries' directory, then into the site project's xslt
            // folder. The result is normalised to a full path.
            return Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../../029_JallavikCmsUXSiteWeb/WorkArea/xslt", name));
        }

        [Fact]
        public void ForumPostIsMadeAbsoluteThenFilteredAsTheForumDoes()
        {
            XsltArgumentList args = new XsltArgumentList();
            args.AddParam("baseURL", string.Empty, "http://site");
            string post = "<root><p onclick=\"steal()\">hi <a href=\"/t.aspx\">topic</a><script>steal()</script></p></root>";

            string html = EkFunctions.XSLTransform(post, SiteXslt("forum.xslt"), true, false, args, false);
            // The filter runs on forum.xslt's output, not on the raw post. The test expects the
            // script element and the onclick attribute to be gone while the link stays.
            html = EkFunctions.XSLTransform(html, SiteXslt("ForumFilter.xslt"), true, false, null, false);

            Assert.Contains("<a href=\"http://site/t.aspx\">topic</a>", html);
            Assert.DoesNotContain("script", html);
            Assert.DoesNotContain("onclick", html);
        }

        [Fact]
        public void CommunitySearchResultsRenderAMemberRowWithItsProfileLink()
        {
            string xml = "<root><accessDenied>false</accessDenied><stringIsAFriend>Friend</stringIsAFriend><items><item><oddrow>true</oddrow>"
                + "<avatar>a.gif</avatar><userId>7</userId><displayName>Ann</displayName><templateProfile>profile.aspx</templateProfile>"
                + "<templateParameter>uid</templateParameter><isAFriend>true</isAFriend></item></items></root>";

            string html = EkFunctions.XSLTransform(xml, SiteXslt("CommunitySearch.xsl"), true, false, null, false);

            // The profile link is built from templateProfile, templateParameter and userId:
            // profile.aspx?uid=7.
            Assert.Contains("<a href=\"profile.aspx?uid=7\">Ann</a>", html);
            Assert.Contains("CommunitySearch_ResultTableOddRow", html);
            Assert.Contains(">Friend<", html);
        }
    }
}
