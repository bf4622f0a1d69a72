/*
 * Builds an HtmlEditDisplay for content 42 in language 1033 and checks the script it writes. The
 * comment pop-up's URL must carry the content id and the language, and the hyperlink pop-up must
 * open under the /WorkArea/ path.
 */
using Xunit;

namespace Jallavik.Cms.Controls.Tests
{
    /// <summary>The editor's page script: the pop-up pages it opens for the content being edited.</summary>
    public class HtmlEditTests
    {
        [Fact]
        public void EditorScriptOpensItsPopUpsForTheContentAndInTheWorkArea()
        {
            HtmlEditDisplay display = new HtmlEditDisplay("content_html", "/WorkArea/ewebeditpro/", "", "http://site/", "/WorkArea/", "/", "",
                0, 42, false, "", true, true, false, false, 1033, "");

            string begin = display.BeginJavaScript(42, 1033);
            string selected = display.SelectedJavaScript(1033);

            Assert.Contains("CommentPopUpPage=\"commentpopup.aspx?ref_type=C&id=42&LangType=1033\"", begin);
            Assert.Contains("window.open('/WorkArea/hyperlinkpopup.htm?editorName=", selected);
        }
    }
}
