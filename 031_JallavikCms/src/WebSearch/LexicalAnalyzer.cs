namespace Jallavik.Cms.WebSearch
{
    using System;
    using System.Globalization;
    using System.Text.RegularExpressions;

    /// <summary>
    /// lexical parser for Content Idex serach dialect
    /// </summary>
    public class LexicalAnalyzer
    {
        /// <summary>
        /// Contains the match of the regex and current expression
        /// </summary>
        private Match match;

        /// <summary>
        /// Contains the previous match of the expression
        /// </summary>
        private Match previousMatch;

        /// <summary>
        /// Prev prev match
        /// </summary>
        private Match prevPrevMathch;

        /// <summary>
        /// Contiains the expression to check for
        /// </summary>
        private string expression;

        /// <summary>
        /// Regex Pattern to use for tokenization
        /// </summary>
        public static string Pattern = "\"[^\"]+\"|[^\\u0000-\\u0020\"]+";

        /// <summary>
        /// Initializes a new instance of the <see cref="LexicalAnalyzer"/> class.
        /// </summary>
        /// <param name="expression">Search Expression</param>
        public LexicalAnalyzer(string expression)
        {
            this.expression = expression;
        }

        /// <summary>
        /// Gets current lexical
        /// </summary>
        public string Current
        {
            get
            {
                return match.Value;
            }
        }

        /// <summary>
        /// Gets previous lexeme
        /// </summary>
        public Match PreviousMatch
        {
            get
            {
                return prevPrevMathch;
            }
        }

        /// <summary>
        /// Gets previous prev lexical
        /// </summary>
        public Match PrevPrevMatch
        {
            get
            {
                return previousMatch;
            }
        }

        /// <summary>
        /// Gets current match lexical
        /// </summary>
        public Match CurrentMatch
        {
            get
            {
                return match;
            }
        }

        /// <summary>
        /// Method to move to next lexeme
        /// </summary>
        /// <returns>lexeme type</returns>
        public TokenType MoveNext()
        {
            prevPrevMathch = previousMatch;
            previousMatch = match;
            if (match == null)
            {
                match = Regex.Match(this.expression, LexicalAnalyzer.Pattern, RegexOptions.Compiled);
            }
            else
            {
                match = match.NextMatch();
            }

            TokenType ret;

            if (match.Success)
            {
                string s = (this.Current).ToLower(CultureInfo.InvariantCulture);
                switch (s)
                {
                    case "or":
                    case "|":
                        ret = TokenType.Or;
                        break;
                    case "not":
                    case "!":

                        if (this.previousMatch == null || this.previousMatch.ToString().Trim() == "(")
                        {
                            ret = TokenType.Not;
                        }
                        else
                        {
                            if (string.Compare(this.previousMatch.Value, "and", true, CultureInfo.InvariantCulture) == 0
                                || (this.previousMatch.Value == "&"))
                            {
                                ret = TokenType.AndNot;
                            }
                            else
                            {
                                ret = TokenType.Word;
                            }
                        }

                        break;
                    case "near":
                    case "~":
                        ret = TokenType.Near;
                        break;
                    case "and":
                    case "&":
                        ret = TokenType.And;
                        break;
                    case "**":
                        ret = TokenType.Stem;
                        break;
                    case "(":
                        ret = TokenType.LeftParenthesis;
                        break;
                    case ")":
                        ret = TokenType.RightParenthesis;
                        break;
                    case "weight":
                        ret = TokenType.Weight;
                        break;

                    default:

                        if (s[0] == '#')
                        {
                            ret = TokenType.RegularExpression;
                        }
                        else if (s[0] == '@' || s[0] == '$')
                        {
                            ret = TokenType.Property;
                        }
                        else if (s.Length > 1 && s[s.Length - 1] == '*' && s[s.Length - 2] == '*')
                        {
                            ret = TokenType.Stem;
                        }
                        else if (s[0] == '"')
                        {
                            if (s[s.Length - 1] == '"')
                            {
                                ret = TokenType.QuotedString;
                            }
                            else
                            {
                                ret = TokenType.InvalidCharacter;
                            }
                        }
                        else if (s == "*")
                        {
                            ret = TokenType.Any;
                        }
                        else if (s == "?")
                        {
                            ret = TokenType.Anonymous;
                        }
                        else
                        {
                            ret = TokenType.Word;
                        }

                        break;
                }
            }
            else
            {
                ret = TokenType.EndOfFile;
            }

            return ret;
        }

        /// <summary>
        /// Method to Back to previous lexeme
        /// </summary>
        internal void BackTrack()
        {
            this.match = previousMatch;
        }
    }

    /// <summary>
    /// Item lexeme
    /// </summary>
    public class Item
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="Item"/> class.
        /// </summary>
        /// <param name="tokenType">Token Type</param>
        /// <param name="token">token as a string</param>
        public Item(TokenType tokenType, string token)
        {
            this.TokenType = tokenType;
            this.Token = token;
        }

        /// <summary>
        /// ToString overriden value to print out the values in the
        /// required format.
        /// </summary>
        /// <returns>Print Words</returns>
        public override string ToString()
        {
            return this.TokenType.ToString() + Token + " ; ";
        }

        /// <summary>
        /// The Token Type for this Item
        /// </summary>
        public TokenType TokenType;

        /// <summary>
        /// The actual Token Expression
        /// </summary>
        public String Token;
    }
}
