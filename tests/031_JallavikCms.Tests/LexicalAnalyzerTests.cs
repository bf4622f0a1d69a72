/*
 * Checks the query lexer by draining it into "Type text" strings and comparing them with expected
 * lists. The Tokens helper steps the lexer until it reports EndOfFile and reads Current after each
 * step. The tests cover operators, quoted phrases and groups, and the context rules that decide
 * whether a "not" negates, joins an AND or is just a word.
 */
using System.Collections.Generic;
using Xunit;

namespace Jallavik.Cms.WebSearch.Tests
{
    public class LexicalAnalyzerTests
    {
        private static List<string> Tokens(string query)
        {
            var lexer = new LexicalAnalyzer(query);
            var tokens = new List<string>();
            // MoveNext both advances and returns the new token's type, and the loop stops on
            // EndOfFile, so that end marker never appears in the list.
            for (TokenType type = lexer.MoveNext(); type != TokenType.EndOfFile; type = lexer.MoveNext())
            {
                // Pairs the enum name with the token's own text, giving entries such as "And &" or
                // "Not !".
                tokens.Add(type + " " + lexer.Current);
            }
            return tokens;
        }

        [Fact]
        public void TokenisesQuotedPhrasesOperatorsPropertiesAndGroups()
        {
            // One query covers each kind: "cat**" stays a single Stem token, the word "near"
            // becomes Near, "#filename" becomes RegularExpression, a lone "*" is Any and "?" is
            // Anonymous.
            Assert.Equal(
                new[]
                {
                    "LeftParenthesis (", "QuotedString \"red car\"", "And &", "Stem cat**", "RightParenthesis )",
                    "Or |", "Property @DocTitle", "Word blue", "Near near", "RegularExpression #filename", "Any *", "Anonymous ?",
                },
                Tokens("( \"red car\" & cat** ) | @DocTitle blue near #filename * ?"));
        }

        [Fact]
        public void NotNegatesOnlyAtTheStartOrAfterAParenthesisAndAfterAndItIsAndNot()
        {
            Assert.Equal(new[] { "Not not", "Word cats" }, Tokens("not cats"));
            Assert.Equal(new[] { "LeftParenthesis (", "Not !", "Word cats", "RightParenthesis )" }, Tokens("( ! cats )"));
            // After an AND, a following NOT is lexed as AndNot, not as Not.
            Assert.Equal(new[] { "Word dogs", "And AND", "AndNot NOT", "QuotedString \"hot cats\"" }, Tokens("dogs AND NOT \"hot cats\""));
            // In the middle of a query after a word, "not" is an ordinary Word, unlike at the
            // start or after "(".
            Assert.Equal(new[] { "Word dogs", "Word not", "Word cats" }, Tokens("dogs not cats"));
        }
    }
}
