/*
 * Tests the social bar's link items and several work-area stylesheets without SQL Server. The
 * AddTo, Digg and Email items are built directly with small string tables, and the tests check
 * their text, tooltip, click script and URLs. The stylesheet tests locate XSLT files in the site
 * project's WorkArea/xslt folder by walking up from the test base directory. They run hand-written
 * XML through EkXml.XSLTransform and search the resulting HTML for expected pieces.
 */
using System;
using System.IO;
using Jallavik.Cms.Common;
using Jallavik.Cms.Common.SocialBarItems;
using Xunit;

namespace Jallavik.Cms.Controls.Tests
{
    /// <summary>The social controls' jobs that run without SQL Server: the social bar's items and the stylesheets the controls load.</summary>
    public class SocialTests
    {
        /// <summary>
        /// Label and tooltip pairs for add, remove, cancel and accept; the asserts show that Text
        /// comes from an even index and ToolTip from the odd index after it.
        /// </summary>
        private static readonly string[] AddToStrings = { "Add", "Add tip", "Remove", "Remove tip", "Cancel", "Cancel tip", "Accept", "Accept tip" };

        [Fact]
        public void SocialBarAddToOffersWhatTheMembershipAllows()
        {
            // The four links differ in status, object id, bar type and index: a pending friend
            // request, an invited group member, a group leader and a content item with status 0.
            AddToLink pending = new AddToLink("http://127.0.0.1/p.aspx", "Page", "/img/", (int)EkEnumeration.FriendStatus.Pending, 12, EkEnumeration.CMSSocialBarTypes.User, "sb1", 0, AddToStrings, 1033);
            AddToLink invited = new AddToLink("http://127.0.0.1/p.aspx", "Page", "/img/", (int)EkEnumeration.GroupMemberStatus.InvitedMember, 7, EkEnumeration.CMSSocialBarTypes.CommunityGroup, "sb1", 1, AddToStrings, 1033);
            AddToLink leader = new AddToLink("http://127.0.0.1/p.aspx", "Page", "/img/", (int)EkEnumeration.GroupMemberStatus.Leader, 7, EkEnumeration.CMSSocialBarTypes.CommunityGroup, "sb1", 2, AddToStrings, 1033);
            AddToLink favorite = new AddToLink("http://127.0.0.1/p.aspx", "Page", "/img/", 0, 30, EkEnumeration.CMSSocialBarTypes.Content, "sb1", 3, AddToStrings, 1033);

            // Per the expected strings, a pending request offers Cancel, an invitation Accept, a
            // leader Remove and content Add.
            Assert.Equal("Cancel", pending.Text);
            Assert.Equal("Accept tip", invited.ToolTip);
            Assert.Equal("Remove", leader.Text);
            Assert.Equal("Add", favorite.Text);
            // The click script is expected to carry the bar id, the link's index, the object id,
            // the quoted type name and the CancelRequest constant, in that order.
            Assert.Contains("'sb1', 0, 12, 'User', " + AddToLink.CancelRequest, pending.NavOnClick);
        }

        [Fact]
        public void SocialBarShareAndEmailLinksCarryThePage()
        {
            // The page URL has a space and query separators, and the title has an ampersand, so
            // both Digg parameters must be URL-encoded, with lower-case escapes and plus for a
            // space.
            DiggLink digg = new DiggLink("http://127.0.0.1/a b.aspx?id=1&x=2", "A & B", "/img/", new[] { "Digg", "Digg it" });
            // The third string formats the subject and the fourth the body; the expected URL shows
            // {1} filled with the title and {0} with the page.
            EmailLink email = new EmailLink("http://127.0.0.1/a.aspx", "News", "/img/", new[] { "Email", "Email this", "{1}", "See {0}" });

            Assert.Equal("http://digg.com/submit?url=http%3a%2f%2f127.0.0.1%2fa+b.aspx%3fid%3d1%26x%3d2&title=A+%26+B", digg.NavURL);
            Assert.Equal("/img/digg.gif", digg.ImageURL);
            // Unlike the Digg link, the mailto body uses upper-case escapes and %20 for a space.
            Assert.Equal("mailto:?subject=News&body=See%20http%3A%2F%2F127.0.0.1%2Fa.aspx", email.NavURL);
        }

        /// <summary>The control's XML through a stylesheet of the site's work area, as the controls transform it (042's EkXml).</summary>
        private static string Transform(string stylesheet, string xml)
        {
            // Goes five levels up from the base directory and then into the site project's
            // stylesheet folder, so the path resolves only while the test binaries sit at that
            // depth in the source tree.
            string path = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../../029_JallavikCmsUXSiteWeb/WorkArea/xslt/", stylesheet));
            return EkXml.XSLTransform(xml, path, true, false, null, false, null);
        }

        [Fact]
        public void MyAccountStylesheetShowsTheCustomersAddressesOrTheSignInNotice()
        {
            // The signed-in XML carries user and billing data plus the heading strings; the
            // signed-out XML carries only the not-logged-in notice.
            string signedIn = Transform("MyAccount.xsl", "<root><controlId>ma</controlId><isLoggedIn>true</isLoggedIn><error>false</error><resourceStrings><billingAddress>Billing</billingAddress><shippingAddress>Shipping</shippingAddress><personalInformation>You</personalInformation></resourceStrings><userInfo><firstName>Ada</firstName><lastName>Lovelace</lastName><emailAddress>ada@example.org</emailAddress></userInfo><billingInfo><name>Ada L</name><address1>1 Main St</address1><city>London</city><postalCode>N1</postalCode></billingInfo></root>");
            string signedOut = Transform("MyAccount.xsl", "<root><isLoggedIn>false</isLoggedIn><error>false</error><resourceStrings><youAreNotLoggedIn>Please sign in</youAreNotLoggedIn></resourceStrings></root>");

            Assert.Contains("ada@example.org", signedIn);
            Assert.Contains("<h3>Billing</h3>", signedIn);
            Assert.Contains("1 Main St", signedIn);
            Assert.Contains("Please sign in", signedOut);
            // The signed-out output must not contain the billingInfo element name.
            Assert.DoesNotContain("billingInfo", signedOut);
        }

        [Fact]
        public void InviteStylesheetShowsTheFormThenWhatWasSent()
        {
            // displayMode picks the branch: baseUI draws the input form, whose field name is built
            // from uniqueId, and responseUI lists each item's result.
            string form = Transform("invite.xsl", "<result><config><displayMode>baseUI</displayMode><uniqueId>inv</uniqueId></config><titlebar><itemText>Invite</itemText></titlebar><emails><itemText>Addresses</itemText><columns>30</columns><rows>5</rows></emails><button><itemText>Send</itemText></button></result>");
            // The three items cover a newly invited address, an existing member and an item with
            // only an error message.
            string sent = Transform("invite.xsl", "<result><config><displayMode>responseUI</displayMode><uniqueId>inv</uniqueId><sentInvitationMsg>was invited</sentInvitationMsg><alreadyUserMsg>is a member</alreadyUserMsg></config><items><item><email>a@example.org</email><isUser>false</isUser></item><item><email>b@example.org</email><isUser>true</isUser></item><item><errorMsg>bad address</errorMsg></item></items></result>");

            Assert.Contains("name=\"inv_inviteEmailAddress\"", form);
            Assert.Contains("value=\"Send\"", form);
            Assert.Contains("a@example.org was invited", sent);
            Assert.Contains("b@example.org is a member", sent);
            Assert.Contains("bad address", sent);
        }

        [Fact]
        public void MessagingStylesheetsShowTheMessageAndTheUsersToPick()
        {
            // In write mode the recipient field name is controlid appended with no separator.
            string write = Transform("messaging.xsl", "<result><displaymode>write</displaymode><controlid>pm</controlid><items><item><touserid>5</touserid><to>Bob</to><subject>Hi</subject><message>Hello</message></item></items></result>");
            string users = Transform("MsgUserSelect.xsl", "<root><controlId>pm</controlId><items><item><userId>5</userId><displayName>Bob</displayName></item><item><userId>6</userId><displayName>Eve</displayName></item></items></root>");

            Assert.Contains("name=\"ektouseridpm\"", write);
            Assert.Contains("value=\"Hi\"", write);
            Assert.Contains("value=\"6\"", users);
            Assert.Contains("Eve", users);
        }

        [Fact]
        public void ProfileStylesheetShowsTheMemberAndHidesTheAddressUnlessAllowed()
        {
            // enableEmailDisplay is false, so the address must be missing from the output while
            // the name and attributes still show.
            string html = Transform("ProfileBasic.xsl", "<root><enableEmailDisplay>false</enableEmailDisplay><user><id>9</id><displayname>Ada</displayname><emailAddress>ada@example.org</emailAddress><attributes><attribute><name>City</name><value>London</value></attribute></attributes></user></root>");

            Assert.Contains("Ada", html);
            Assert.Contains("London", html);
            Assert.DoesNotContain("ada@example.org", html);
        }
    }
}
