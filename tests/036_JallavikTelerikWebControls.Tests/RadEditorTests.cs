/*
 * Drives the editor control through full page requests outside a web server and checks its markup,
 * its registered client scripts and how it handles postbacks. The static Site class builds, once
 * per process, a temporary RadControls folder holding an en-US localization file and a two-toolbar
 * tools file. It hands out pages preset with both, and tests write extra tools, config or
 * localization files beside that folder through Write. Where a postback is needed, a test builds a
 * second page whose posted form carries the editor's field under its ID "ed". That form is the
 * only thing passed from one page to the next.
 */
using System;
using System.Collections.Specialized;
using System.IO;
using System.Text.RegularExpressions;
using System.Web;
using Jallavik.Cms.API;
using Xunit;

namespace Jallavik.Telerik.WebControls.Tests
{
    /// <summary>
    /// The site folder the tests' editors use: RadControls/Editor with its en-US Main.xml, and the
    /// tools file of two toolbars.
    /// </summary>
    internal static class Site
    {
        public static readonly string RadControls;
        public static readonly string ToolsFile;

        static Site()
        {
            // The cache reads its provider from App.config before HttpRuntime's first use hands
            // the configuration over to the web configuration system (Mono).
            var provider = Jallavik.Cms.Caching.Provider.CacheProviderManager.Provider;
            // The static constructor runs once, so every test in the process shares this root; the
            // sv-SE test adds a folder to it.
            string root = Path.Combine(Path.GetTempPath(), "p036-" + Guid.NewGuid().ToString("N"));
            // The trailing slash lets later paths be appended by plain string concatenation, and
            // it is also the prefix the rendered image src is expected to start with.
            RadControls = Path.Combine(root, "RadControls") + "/";
            // CreateDirectory makes every missing level, from the root down to en-US.
            Directory.CreateDirectory(RadControls + "Editor/Localization/en-US");
            // Only Bold and CancelButton get texts here; the toolbar test reads Bold's tooltip
            // from this file.
            File.WriteAllText(RadControls + "Editor/Localization/en-US/Main.xml",
                "<localization><string id=\"Bold\">Bold text</string><string id=\"CancelButton\">Cancel</string></localization>");
            // Main holds Bold with a shortcut, a separator and Zoom; Format is docked at the
            // bottom and holds the FontName dropdown. Zoom lets the browser test see one tool
            // offered to one user agent and left out for another.
            ToolsFile = Write("ToolsFile.xml",
                "<root><fontNames><font name=\"Arial\" /></fontNames>" +
                "<tools name=\"Main\"><tool name=\"Bold\" shortcut=\"CTRL+B\" /><tool separator=\"true\" /><tool name=\"Zoom\" /></tools>" +
                "<tools name=\"Format\" dockingZone=\"Bottom\"><tool name=\"FontName\" /></tools></root>");
        }

        public static string Write(string name, string xml)
        {
            // Trimming the slash first makes GetDirectoryName return root rather than the
            // RadControls folder, so extra files land in root, beside RadControls.
            string path = Path.Combine(Path.GetDirectoryName(RadControls.TrimEnd('/')), name);
            File.WriteAllText(path, xml);
            return path;
        }

        public const string Firefox = "Mozilla/5.0 (X11; Linux x86_64; rv:128.0) Gecko/20100101 Firefox/128.0";
        public const string InternetExplorer = "Mozilla/5.0 (Windows NT 10.0; Trident/7.0; rv:11.0) like Gecko";

        public static EditorPage Page(NameValueCollection posted = null)
        {
            // Posted stays null for a plain GET; a non-null collection makes the page treat the
            // request as a postback.
            var page = new EditorPage { Posted = posted };
            page.Editor.RadControlsDir = RadControls;
            page.Editor.ToolsFile = ToolsFile;
            return page;
        }

        /// <summary>
        /// The text of the hidden textarea that posts the content back under the editor's name.
        /// </summary>
        public static string PostedField(string markup)
        {
            // Takes the first textarea whose name is exactly ed, quoted either way, trims the
            // surrounding line breaks and tabs, and HTML-decodes the result. The capture allows no
            // '<', so the content has to arrive escaped, e.g. <p>Hello</p> as
            // %3cp%3eHello%3c/p%3e.
            return HttpUtility.HtmlDecode(Regex.Match(markup, "<textarea[^>]*name=[\"']ed[\"'][^>]*>([^<]*)</textarea>").Groups[1].Value.Trim('\r', '\n', '\t'));
        }
    }

    public class RadEditorTests
    {
        [Fact]
        public void RendersTheToolsFilesTwoToolbarsAndReadsThePostedContentBack()
        {
            var page = Site.Page();
            page.Editor.Html = "<p>Hello</p>";
            string markup = page.Run(Site.Firefox);

            // The first toolbar in the top docking zone, the second in the bottom one.
            int top = markup.IndexOf("id=\"Toped\""), main = markup.IndexOf("id=\"edToolbar0\"");
            int content = markup.IndexOf("id=\"RadEContentHoldered\""), bottom = markup.IndexOf("id=\"Bottomed\"");
            int format = markup.IndexOf("id=\"edToolbar1\"");
            // Passing the markup as the message prints the whole page if the check fails. The
            // expected order is Toped, edToolbar0, RadEContentHoldered, Bottomed, edToolbar1; each
            // id ends in "ed", the editor's ID.
            Assert.True(top >= 0 && top < main && main < content && content < bottom && bottom < format, markup);
            // Bold's icon from the skin, its tooltip from the localization with its shortcut.
            Assert.Contains("src=\"" + Site.RadControls + "Editor/Skins/Default/buttons/Bold.gif\"", markup);
            Assert.Contains("title=\"Bold text (CTRL+B)\"", markup);
            Assert.Contains("class=\"RadEDropDownOff\" title=\"FontName\"", markup);
            // Zoom is in the tools file but absent from this markup, because Site.Firefox's user
            // agent is not offered it (see the browser test).
            Assert.DoesNotContain("Zoom", markup);
            Assert.True(page.ClientScript.IsClientScriptIncludeRegistered(typeof(JS), "RadEditorRadEditorScript"));
            Assert.True(page.ClientScript.IsStartupScriptRegistered(typeof(RadEditor), "ed"));
            // The field carries '<' and '>' as %3c and %3e, not as HTML entities.
            Assert.Equal("%3cp%3eHello%3c/p%3e", Site.PostedField(markup));

            // This new page stands in for the next request; only the posted field carries the
            // content over.
            var postback = Site.Page(new NameValueCollection { { "ed", "%3cp%3eChanged%3c/p%3e" } });
            bool changed = false;
            postback.Editor.TextChanged += delegate { changed = true; };
            postback.Run(Site.Firefox);

            Assert.Equal("<p>Changed</p>", postback.Editor.Html);
            // The postback page's editor had no Html set, and TextChanged is raised for the posted
            // content.
            Assert.True(changed);
        }

        [Fact]
        public void ContentWithPercentSignsAndMarkupComesBackUnchangedFromItsField()
        {
            // The string mixes a literal percent sign, text that looks already encoded ('%3c'), an
            // entity and quoted attributes. Decoding it once too often, or unescaping the entity,
            // would show up as a difference.
            const string html = "<p title=\"a&b\">50% off, '%3c' is not &lt;</p>";
            var page = Site.Page();
            page.Editor.Html = html;
            string field = Site.PostedField(page.Run(Site.Firefox));

            // None of these five characters may appear raw in the field, even after HTML decoding.
            Assert.DoesNotMatch("[<>&\"']", field);
            var postback = Site.Page(new NameValueCollection { { "ed", field } });
            postback.Run(Site.Firefox);
            Assert.Equal(html, postback.Editor.Html);
        }

        [Fact]
        public void ConfigFileSetsPropertiesByNameAndNamesTheToolsFile()
        {
            var page = Site.Page();
            // The tools file is cleared, so the toolbars can only come from the ToolsFile that the
            // config names.
            page.Editor.ToolsFile = "";
            page.Editor.ConfigFile = Site.Write("Config.xml",
                "<configuration><property name=\"Skin\">Office</property><property name=\"StripFormattingOptions\">msword</property>" +
                "<property name=\"ToolsFile\">" + Site.ToolsFile + "</property><property name=\"NoSuchProperty\">1</property></configuration>");
            page.Run(Site.Firefox);

            Assert.Equal("Office", page.Editor.Skin);
            Assert.Equal(EditorStripFormattingOptions.MSWord, page.Editor.StripFormattingOptions);
            Assert.Equal(new[] { "Main", "Format" }, new[] { page.Editor.Toolbars[0].Name, page.Editor.Toolbars[1].Name });

            var unknown = Site.Page();
            unknown.Editor.ConfigFile = Site.Write("BadConfig.xml", "<configuration><property name=\"StripFormattingOptions\">Html</property></configuration>");
            // "msword" above maps to MSWord despite its case, but "Html" is refused. The resulting
            // ArgumentException arrives wrapped in another exception, so GetBaseException is
            // needed to reach it.
            Assert.IsType<ArgumentException>(Assert.ThrowsAny<Exception>(() => unknown.Run(Site.Firefox)).GetBaseException());
        }

        [Fact]
        public void BrowsersDecideBetweenTextAreaAndEditorAndWhetherZoomIsOffered()
        {
            var plain = Site.Page();
            plain.Editor.Html = "<b>x</b>";
            // With a null user agent the editor renders the plain textarea instead of the
            // toolbars, and it registers the control utils script.
            string markup = plain.Run(null);

            Assert.Contains("<textarea id=\"RadEContentTextareaed\" name=\"ed\"", markup);
            Assert.Equal("%3cb%3ex%3c/b%3e", Site.PostedField(markup));
            Assert.DoesNotContain("edToolbar0", markup);
            Assert.True(plain.ClientScript.IsClientScriptIncludeRegistered(typeof(JS), "RadEditorControlUtilsScript"));

            var ie = Site.Page();
            ie.Run(Site.InternetExplorer);
            // Toolbars and Tools are indexed by name and give null for a name that is not there,
            // which is how the missing Zoom shows.
            Assert.NotNull(ie.Editor.Toolbars["Main"].Tools["Zoom"]);
            var firefox = Site.Page();
            firefox.Run(Site.Firefox);
            Assert.Null(firefox.Editor.Toolbars["Main"].Tools["Zoom"]);
        }

        [Fact]
        public void ReadOnlyEditorBecomesEditableOnItsEditPostbackAndCancelKeepsTheContent()
        {
            var readOnly = Site.Page();
            readOnly.Editor.Editable = false;
            readOnly.Editor.Html = "<p>Old</p>";
            // A non-editable editor renders its content as HTML inside a div with the editor's id,
            // plus a link that posts back with RadEditorEdit.
            string markup = readOnly.Run(Site.Firefox);

            Assert.Matches("<div id=\"ed\">\\s*<p>Old</p>\\s*</div>", markup);
            Assert.Contains("__doPostBack(&#39;ed&#39;,&#39;RadEditorEdit&#39;)", markup);
            Assert.DoesNotContain("edToolbar0", markup);

            // __EVENTTARGET and __EVENTARGUMENT are the page's postback fields; naming ed as the
            // target routes the RadEditorEdit argument to the editor.
            var edit = Site.Page(new NameValueCollection { { "ed", "%3cp%3eOld%3c/p%3e" }, { "__EVENTTARGET", "ed" }, { "__EVENTARGUMENT", "RadEditorEdit" } });
            edit.Editor.Editable = false;
            edit.Editor.Html = "<p>Old</p>";
            edit.Run(Site.Firefox);
            Assert.True(edit.Editor.Editable);

            // The posted content says New, but RadEditorCancel keeps the Html the page set, so the
            // edit is discarded.
            var cancel = Site.Page(new NameValueCollection { { "ed", "%3cp%3eNew%3c/p%3e" }, { "__EVENTTARGET", "ed" }, { "__EVENTARGUMENT", "RadEditorCancel" } });
            cancel.Editor.Html = "<p>Old</p>";
            cancel.Run(Site.Firefox);
            Assert.Equal("<p>Old</p>", cancel.Editor.Html);

            var noPermission = Site.Page();
            // Without permission the editor renders no textarea at all, so nothing of its content
            // can be posted.
            noPermission.Editor.HasPermission = false;
            noPermission.Editor.Html = "<p>Old</p>";
            Assert.DoesNotContain("<textarea", noPermission.Run(Site.Firefox));
        }

        [Fact]
        public void DropDownItemsWithABackslashOrALineBreakStayInsideTheirScriptStrings()
        {
            var page = Site.Page();
            page.Editor.ToolsFile = Site.Write("ItemTools.xml",
                "<root><tools name=\"Main\"><tool name=\"Signature\"><item name=\"Share\" value=\"\\\\server\\docs\" />" +
                "<item name=\"Regards\" value=\"Regards,&#10;Ann\" /></tool></tools></root>");
            page.Run(Site.Firefox);

            // The private settings-script builder is called by reflection after Run has loaded the
            // item tools file; "loc" is passed as its only argument.
            string script = (string)typeof(RadEditor).GetMethod("GetClientSettingsScript", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance)
                .Invoke(page.Editor, new object[] { "loc" });
            // The expected string is verbatim. The script must hold each backslash doubled, so
            // \\server\docs becomes '\\\\server\\docs', and the &#10; line break becomes \n;
            // neither then ends the JavaScript string early.
            Assert.Contains(@"'\\\\server\\docs'", script);
            Assert.Contains(@"'Regards,\nAnn'", script);
        }

        [Fact]
        public void EachLanguageGetsTheTextsOfItsOwnLocalizationFile()
        {
            // sv-SE is added to the shared Site folder, so the first assert checks that a page
            // without a language still reads en-US.
            Directory.CreateDirectory(Site.RadControls + "Editor/Localization/sv-SE");
            File.WriteAllText(Site.RadControls + "Editor/Localization/sv-SE/Main.xml",
                "<localization><string id=\"Bold\">Fet stil</string></localization>");
            Assert.Contains("title=\"Bold text (CTRL+B)\"", Site.Page().Run(Site.Firefox));

            var swedish = Site.Page();
            swedish.Editor.Language = "sv-SE";
            // Only Bold is translated, and the shortcut is appended to the Swedish text in the
            // same way.
            Assert.Contains("title=\"Fet stil (CTRL+B)\"", swedish.Run(Site.Firefox));
        }

        [Fact]
        public void ToolsButtonWithAChildThatIsNoButtonFailsTheLoad()
        {
            var page = Site.Page();
            // A toolsbutton here holds FontName, which renders as a dropdown, not a button;
            // loading the file throws an ApplicationException that names the tool in quotes.
            page.Editor.ToolsFile = Site.Write("BadTools.xml",
                "<root><tools><tool name=\"Tables\" type=\"toolsbutton\"><tool name=\"FontName\" /></tool></tools></root>");

            var error = Assert.ThrowsAny<Exception>(() => page.Run(Site.Firefox)).GetBaseException();
            Assert.IsType<ApplicationException>(error);
            Assert.Contains("'FontName'", error.Message);
        }
    }
}
