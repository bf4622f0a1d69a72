/*
 * Splits a search query string into a lazy stream of tokens for a parser: Operator tokens for
 * brackets, signs and comparisons, Literal tokens for quoted text, Word tokens for everything
 * else, and a final End token. Tokenize drives the scan, while ReadNext pulls characters from a
 * CharEnumerator held in a field and sets EndOfString once input runs out. The field peek always
 * holds the character the next step will examine. Because reader, peek, Line and EndOfString are
 * instance fields reset when enumeration starts, one tokenizer should not run two enumerations at
 * the same time.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;

namespace Jallavik.Cms.Search.Query
{
    internal class QueryTokenizer : ITokenizer
    {
        private CharEnumerator reader;
        /// <summary>
        /// Characters that end a word. '-' and '^' are not in the list, so they become operators
        /// only at the start of a token; inside a word such as a-b they stay part of the word.
        /// </summary>
        private static readonly char[] invalidCharacters = new char[] { ' ', '(', ')', '"', '+', ':', '>', '<', '=', '~', '\t', '\n' };
        /// <summary>
        /// Starts as a space so the whitespace-skipping loop reads the first real character before
        /// anything is matched.
        /// </summary>
        private char peek = ' ';

        public int Line { get; private set; }
        public bool EndOfString { get; private set; }

        /// <summary>
        /// Returns the next character, or '\0' with EndOfString set once the enumerator is
        /// exhausted; the skip loop stops on '\0' and the word and quote loops stop on EndOfString.
        /// </summary>
        char ReadNext()
        {
            if (reader.MoveNext() == true)
            {
                this.EndOfString = false;
                return reader.Current;
            }
            else
            {
                this.EndOfString = true;
                return '\0';
            }
        }

        public IEnumerable<Token> Tokenize(string text)
        {
            // Tokenize is an iterator, so this reset runs only when the caller starts enumerating.
            // Trimming keeps leading and trailing whitespace away from the scanner.
            this.reader = text.Trim().GetEnumerator();
            this.peek = ' ';
            this.Line = 0;
            // An empty string skips the main loop and yields only the End token.
            this.EndOfString = text.Length == 0;

            while (EndOfString == false)
            {
                // Skips spaces and tabs and counts newlines in Line; it stops on the first other
                // character or at '\0'.
                for (; peek != '\0'; peek = ReadNext())
                {
                    if (peek == ' ' || peek == '\t')
                    {
                        continue;
                    }
                    else if (peek == '\n')
                    {
                        Line = Line + 1;
                    }
                    else break;
                }

                // Each case moves peek past what it consumes, either before or after yielding, so
                // the next pass starts on unread input.
                switch (peek)
                {
                    case '(':
                        peek = ReadNext();
                        yield return new Operator("(");
                        break;
                    case ')':
                        peek = ReadNext();
                        yield return new Operator(")");
                        break;
                    case '+':
                        peek = ReadNext();
                        yield return new Operator("+");
                        break;
                    case '-':
                        peek = ReadNext();
                        yield return new Operator("-");
                        break;
                    case ':':
                        peek = ReadNext();
                        yield return new Operator(":");
                        break;
                    case '=':
                        peek = ReadNext();
                        yield return new Operator("=");
                        break;
                    case '<':
                        peek = ReadNext();
                        // One character of lookahead: '<=' consumes both characters, while a bare
                        // '<' leaves the following character in peek for the next token.
                        if (peek == '=')
                        {
                            yield return new Operator("<=");
                            peek = ReadNext();
                        }
                        else
                        {
                            yield return new Operator("<");
                        }

                        break;
                    case '>':
                        peek = ReadNext();
                        if (peek == '=')
                        {
                            yield return new Operator(">=");
                            peek = ReadNext();
                        }
                        else
                        {
                            yield return new Operator(">");
                        }

                        break;
                    case '^':
                        peek = ReadNext();
                        yield return new Operator("^");
                        break;
                    case '"':
                        var sb = new StringBuilder();
                        peek = ReadNext();
                        // Collects everything up to the closing quote, spaces included, as one
                        // Literal; an unclosed quote takes the rest of the text.
                        while (peek != '"' && this.EndOfString == false)
                        {
                            sb.Append(peek);
                            peek = ReadNext();
                        }

                        // Steps past the closing quote; at end of input this just reads '\0'
                        // again.
                        peek = ReadNext();
                        var value = sb.ToString();
                        yield return new Literal(value);
                        break;
                    default:
                        // A word runs until a character from invalidCharacters or the end of
                        // input, so title:foo gives Word title, Operator ':' and Word foo.
                        if (IsValidCharacter(peek))
                        {
                            sb = new StringBuilder();
                            do
                            {
                                sb.Append(peek);
                                peek = ReadNext();
                            }
                            while (IsValidCharacter(peek) && this.EndOfString == false);

                            var lexeme = sb.ToString();
                            // Keywords are matched case-sensitively, so and or Or stay ordinary
                            // words.
                            switch (lexeme)
                            {
                                case "AND":
                                    yield return new Operator("AND");
                                    break;
                                case "OR":
                                    yield return new Operator("OR");
                                    break;
                                // ANDNOT is emitted as two tokens, AND followed by the minus
                                // operator, so the parser sees it like AND -term.
                                case "ANDNOT":
                                    yield return new Operator("AND");
                                    yield return new Operator("-");
                                    break;
                                default:
                                    yield return new Word(lexeme);
                                    break;
                            }
                        }
                        else
                        {
                            // Any character that has no case of its own and cannot start a word,
                            // such as '~', becomes a one-character Word. peek is advanced to the
                            // next character so the loop moves on instead of producing it forever.
                            var commentChar = new Word(peek.ToString());
                            peek = ReadNext();
                            yield return commentChar;
                        }

                        break;
                }
            }

            // Gives the parser a terminal token, even for empty text.
            yield return new Token(Tag.End);
        }

        bool IsValidCharacter(char ch)
        {
            return invalidCharacters.Contains(ch) == false;
        }
    }
}
