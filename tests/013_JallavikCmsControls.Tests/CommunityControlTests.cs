using Xunit;

namespace Jallavik.Cms.Controls.Tests
{
    /// <summary>The community family's jobs through the controls themselves (out of the build until the controls are in).</summary>
    public class CommunityControlTests
    {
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
    }
}
