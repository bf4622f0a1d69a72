/*
 * Runs requests against a hosted copy of the site, and each test starts its own. One test renders
 * a page holding every ZenteTo widget and matches exact or regex fragments of its HTML. Another
 * posts files to the upload and delete handlers and checks what is left in the App_Data sandbox.
 * The captcha test reads the session-stored code through a helper page and posts it back as a
 * right and a wrong answer. Its requests share one session through cookies.
 */
using System;
using System.IO;
using System.Text.RegularExpressions;
using System.Web;
using Jallavik.Cms.Tests.Site;
using Xunit;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo.Tests
{
    /// <summary>
    /// The ZenteTo widgets on the site's templates, and the file upload's handlers, in the site as
    /// ./start.sh lays it out (HostedSite).
    /// </summary>
    public class TemplateAndUploadTests
    {
        /// <summary>
        /// OnInit runs after the markup's controls exist, so group and menu can be filled here.
        /// HideModule is expected to become the hide() call on the trigger's click, and the nested
        /// NodeCollection becomes the menu's inner list.
        /// </summary>
        private const string Widgets = @"<%@ Page Language=""C#"" %>
<script runat=""server"">
    protected override void OnInit(EventArgs e)
    {
        base.OnInit(e);
        group.Modules = new Jallavik.Cms.Framework.UI.Controls.ZenteTo.Widgets.ModuleCollection { new HideModule() };
        menu.Items.Add(new NodeItem { Text = ""Edit"", NavigateUrl = ""/edit.aspx"", Items = new Jallavik.Cms.Framework.UI.Controls.ZenteTo.Widgets.ContextMenuBase.Items.NodeCollection { new NodeItem { Text = ""Again"" } } });
    }
</script>
<html><head runat=""server""></head><body><form runat=""server"">
<zt:Button ID=""button"" runat=""server"" Text=""Press"" />
<zt:TextField ID=""text"" runat=""server"" Text=""plain"" />
<zt:DateField ID=""date"" runat=""server"" />
<zt:IntegerField ID=""integer"" runat=""server"" />
<zt:DecimalField ID=""decimal"" runat=""server"" />
<zt:PasswordField ID=""password"" runat=""server"" />
<zt:Captcha ID=""captcha"" runat=""server"" CodeLength=""6"" />
<zt:Infotip ID=""tip"" runat=""server"" Text=""Some help"" />
<zt:Wizard ID=""wizard"" runat=""server""><zt:Step ID=""one"" runat=""server"" Name=""First step"" /><zt:Step ID=""two"" runat=""server"" Name=""Second step"" /></zt:Wizard>
<zt:FileUpload ID=""upload"" runat=""server"" />
<zt:Accordion ID=""accordion"" runat=""server""><zt:Tab runat=""server"" Text=""Panel"" Content=""Inside the panel"" /></zt:Accordion>
<zt:ContextMenuBase ID=""menu"" runat=""server"" />
<zt:JavaScriptControlGroup ID=""group"" runat=""server"" AssociatedTriggerIDs=""button"" AssociatedEvents=""click"" AssociatedTargetIDs=""tip"" />
</form></body></html>";

        /// <summary>
        /// A page with one widget of each template: each renders its element (the button, the
        /// fields' text boxes, the captcha's image, the infotip's icon, the wizard's step listing
        /// and button, the upload's form, the accordion's panel, the context menu's nested items,
        /// the script group's module).
        /// </summary>
        [Fact]
        public void EachWidgetRendersThroughItsTemplate()
        {
            // Start writes widgets.aspx into the site before the GET asks for it.
            SiteResponse page = HostedSite.Start(new string[0], "widgets.aspx", Widgets).Request("GET", "/widgets.aspx");

            // Passing page.Text as the message shows the server's error page whenever the status
            // is not 200.
            Assert.True(page.Status == 200, page.Text);
            string html = page.Text;
            Assert.Contains("<button type=\"button\" id=\"button\" class=\"zenteto-control zenteto-button\" title=\"\" onclick=\"\">Press</button>", html);
            // The posted name joins the widget ID, the ctl00 child of its template and input with
            // '$'. In the pattern that '$' is escaped as \$. The captcha post below uses the same
            // name.
            Assert.Matches("<input type=\"text\" value=\"plain\" name=\"text\\$ctl00\\$input\"[^>]*class=\"zenteto-control zenteto-text\"", html);
            foreach (string field in new[] { "date", "integer", "decimal" })
            {
                // The loop relies on each field's CSS suffix matching its ID, for example date
                // giving zenteto-date.
                Assert.Matches("<input type=\"text\" name=\"" + field + "\\$ctl00\\$input\"[^>]*class=\"zenteto-control zenteto-" + field + "\"", html);
            }
            Assert.Matches("<input type=\"password\" name=\"password\\$ctl00\\$input\"", html);
            // Only the start of the src is pinned. It carries the widget's key and CodeLength 6,
            // and the CodeType left unset in the markup renders as Alpha.
            Assert.Matches("<div id=\"captcha\" class=\"zenteto-control zenteto-captcha\"><img src=\"/WorkArea/FrameworkUI/handlers/Jallavik/Controls/ZenteTo/CaptchaImage.ashx\\?key=captcha&length=6&type=Alpha&", html);
            Assert.Contains("<span id=\"tip\" class=\"zenteto-control zenteto-tooltip\"><span class=\"ui-icon ui-icon-help\" title=\"Some help\"></span></span>", html);
            // Step one is active and step two default, so the wizard starts on its first step. At
            // that point it shows a Start submit and no Finish button.
            Assert.Contains("<li class=\"ui-state-active\">First step</li><li class=\"ui-state-default\">Second step</li>", html);
            Assert.Matches("<input type=\"submit\" name=\"wizard\\$ctl02\\$start\" value=\"Start\"", html);
            Assert.DoesNotContain("value=\"Finish\"", html);
            Assert.Contains("<input type=\"file\" name=\"upload$FileUpload$file\" />", html);
            // processor and path are empty because the markup sets neither, and &amp; is the
            // HTML-encoded '&'.
            Assert.Contains("formaction=\"/WorkArea/FrameworkUI/handlers/Jallavik/Controls/ZenteTo/FileUploadHandler.ashx?processor=&amp;path=\"", html);
            Assert.Matches("<h3 id=\"accordion_ctl00\"><a href=\"#\">Panel</a></h3>\\s*<div class=\"zenteto-control zenteto-tab\">Inside the panel</div>", html);
            Assert.Matches("<a href=\"/edit.aspx\"[^>]*>Edit</a>\\s*<ul class=\"zenteto-control zenteto-contextmenu\">\\s*<li class=\"zenteto-contextmenu-item\"><a href=\"#\"[^>]*>Again</a></li>", html);
            Assert.Contains("$jallavik(\"#button\").on(\"click\", function () { $jallavik(\"#tip\").hide(); });", html);
        }

        /// <summary>
        /// The arguments are header lines, then an empty string, then body lines. The body is one
        /// multipart part named like the widget's file input, carrying notes.txt with the text
        /// hello. query is appended to the handler URL.
        /// </summary>
        private static SiteResponse Upload(HostedSite site, string query)
        {
            return site.Request("POST", "/WorkArea/FrameworkUI/handlers/Jallavik/Controls/ZenteTo/FileUploadHandler.ashx" + query,
                "Content-Type: multipart/form-data; boundary=part", "",
                "--part", "Content-Disposition: form-data; name=\"upload$FileUpload$file\"; filename=\"notes.txt\"", "Content-Type: text/plain", "", "hello", "--part--", "");
        }

        /// <summary>
        /// A file posted to the upload handler is kept in the sandbox under the id the handler
        /// answers, until the delete handler deletes it by that id; the widget's processor gets it
        /// (the rename processor moves it to its own name).
        /// </summary>
        [Fact]
        public void UploadedFileIsKeptUnderItsIdUntilDeleted()
        {
            HostedSite site = HostedSite.Start(new string[0]);
            // The sandbox lies under the hosted site's own folder, so each test's files stay
            // separate.
            string sandbox = Path.Combine(site.Folder, "App_Data", "FileUploadSandbox");

            SiteResponse upload = Upload(site, string.Empty);
            Assert.Equal(200, upload.Status);
            // The handler answers the new id as its body; Trim drops the surrounding whitespace
            // before the id becomes a file name.
            string id = upload.Text.Trim();
            Assert.Equal("hello", System.IO.File.ReadAllText(Path.Combine(sandbox, id)));

            string delete = "/WorkArea/FrameworkUI/handlers/Jallavik/Controls/ZenteTo/DeleteFileUploadHandler.ashx?id=" + id;
            Assert.Equal(200, site.Request("GET", delete).Status);
            Assert.False(System.IO.File.Exists(Path.Combine(sandbox, id)));
            // A second delete of the same id answers 404, because the file is already gone.
            Assert.Equal(404, site.Request("GET", delete).Status);

            // The processor is named by the type's full name. With the rename processor the file
            // ends up under its posted name, notes.txt, and nothing remains under the returned id.
            string renamed = Upload(site, "?processor=" + typeof(Widgets.RenameFileUploadedProcessor).FullName).Text.Trim();
            Assert.Equal("hello", System.IO.File.ReadAllText(Path.Combine(sandbox, "notes.txt")));
            Assert.False(System.IO.File.Exists(Path.Combine(sandbox, renamed)));
        }

        /// <summary>
        /// Check runs page validation and writes valid=True or valid=False into the label. That
        /// lets a response's text show whether the captcha accepted the answer.
        /// </summary>
        private const string CaptchaPage = @"<%@ Page Language=""C#"" %>
<script runat=""server"">
    protected void Check(object sender, EventArgs e) { Page.Validate(); result.Text = ""valid="" + Page.IsValid; }
</script>
<html><head runat=""server""></head><body><form runat=""server""><zt:Captcha ID=""captcha"" runat=""server"" CodeLength=""4"" CodeType=""Numeric"" />
<asp:Button ID=""check"" runat=""server"" OnClick=""Check"" /><asp:Label ID=""result"" runat=""server"" /></form></body></html>";

        /// <summary>
        /// The captcha's template checks the posted answer against the code its image was drawn
        /// with (kept in the session under the widget's key).
        /// </summary>
        [Fact]
        public void CaptchaChecksTheAnswerAgainstItsImagesCode()
        {
            // session.aspx, from HostedSite.SessionPage, is asked for a session value by its key
            // further down.
            HostedSite site = HostedSite.Start(new string[0], "captcha.aspx", CaptchaPage, "session.aspx", HostedSite.SessionPage);
            SiteResponse page = site.Request("GET", "/captcha.aspx");
            // The src is HTML-encoded in the page, as &amp; for example, so it is decoded before
            // it is requested.
            string image = HttpUtility.HtmlDecode(Regex.Match(page.Text, "<img src=\"([^\"]+)\"").Groups[1].Value);
            // The image request is made with the page's cookies, and its own cookies are added.
            // page.Cookies is already a Cookie header line, so the image response's 'Cookie: '
            // prefix is cut before the two are joined with '; '.
            string cookies = page.Cookies + "; " + site.Request("GET", image, page.Cookies).Cookies.Substring("Cookie: ".Length);
            // The key is ZenteToCaptcha_ followed by the widget ID. CodeLength 4 and Numeric make
            // the code four digits.
            string code = site.Request("GET", "/session.aspx?key=ZenteToCaptcha_captcha", cookies).Text.Trim();
            Assert.Matches("^[0-9]{4}$", code);

            // The hidden fields from the GET let the postback through, and check=Check fires the
            // button. captcha%24ctl00%24input is the URL-encoded input name, and the answer is
            // appended last.
            string form = "__VIEWSTATE=" + page.Field("__VIEWSTATE") + "&__EVENTVALIDATION=" + page.Field("__EVENTVALIDATION") + "&check=Check&captcha%24ctl00%24input=";
            Assert.Contains("valid=True", site.Request("POST", "/captcha.aspx", cookies, "Content-Type: application/x-www-form-urlencoded", "", form + code).Text);
            // Putting 9 in front changes the answer, so 1234 is posted as 91234 and the captcha
            // must refuse it.
            Assert.Contains("valid=False", site.Request("POST", "/captcha.aspx", cookies, "Content-Type: application/x-www-form-urlencoded", "", form + "9" + code).Text);
        }
    }
}
