/// <summary>
/// provides a low level interface to build and execute search queries
/// </summary>
namespace Jallavik.Cms.WebSearch
{
    using System;

    /// <summary>
    /// Base class for other queries.
    /// </summary>
    public abstract class CiQuery : IQuery
    {
        /// <summary>
        /// The base select statement.
        /// </summary>
        protected static string CiBaseQuery = " and (@contentlanguage = {0} ) and (@searchable = 1) ";

        /// <summary>
        /// The private flag.
        /// </summary>
        protected bool m_isPrivate = false;

        /// <summary>
        /// The Text of our search.
        /// </summary>
        protected string m_text;

        /// <summary>
        /// Typed information.
        /// </summary>
        protected string m_typed;

        /// <summary>
        /// The type of document we are searching for.
        /// </summary>
        protected SearchDocumentType m_docType;

        /// <summary>
        /// The data the provider will use.
        /// </summary>
        protected SearchData.ProviderSearchData m_searchReqData;

        /// <summary>
        /// Supported operators for CI
        /// </summary>
        public static string[] operators = { ">", ">=", ">=", "=", "<", "<=", "!=" };

        /// <summary>
        /// The database colums we need.
        /// </summary>
        private string m_columns = null;

        /// <summary>
        /// The name of the catalog we are using.
        /// </summary>
        private string m_catalogName = null;

        /// <summary>
        /// Ciflags..
        /// </summary>
        private string m_ciFlags = null;

        /// <summary>
        /// The current page we are on.
        /// </summary>
        private int m_currentPage = 0;

        /// <summary>
        /// Whether or not we allow enumeration.
        /// </summary>
        private bool m_allowEnumeration = false;

        /// <summary>
        /// The define column to use.
        /// </summary>
        private string m_defineColumn = null;

        /// <summary>
        /// The search dialect to use.
        /// </summary>
        private string m_dialect = null;

        /// <summary>
        /// For first rows
        /// </summary>
        private int m_firstRows = 0;

        /// <summary>
        /// The column, if any, to group by.
        /// </summary>
        private string m_groupBy = null;

        /// <summary>
        /// The language Id to search in.
        /// </summary>
        private int m_languageId = 0;

        /// <summary>
        /// What to optimize for, first rows, speed,..
        /// </summary>
        private string m_optimizeFor = null;

        /// <summary>
        /// How to sort.
        /// </summary>
        private string m_sortBy = null;

        /// <summary>
        /// Our query's actual query string.  Does not include our database column selects.
        /// </summary>
        private string m_query = CiBaseQuery;

        /// <summary>
        /// Max number of results.
        /// </summary>
        private int m_maxResults = 10;

        /// <summary>
        /// Initializes a new instance of the <see cref="CiQuery"/> class.
        /// </summary>
        /// <param name="providerSearchData">Provider search data</param>
        public CiQuery(Jallavik.Cms.WebSearch.SearchData.SearchRequestData providerSearchData)
        {
            // Converts the incoming request into the provider form that Query, GetCommand and
            // OrderByStatement read. That call also fills Typed and GroupBy and updates
            // DocumentType from the request's SearchFor. The search text is not copied into Text
            // here, so Text must be assigned before GetCommand or GetTyped, which read m_text
            // directly.
            this.MakeProviderDataForQuery(providerSearchData);
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="CiQuery"/> class.
        /// </summary>
        /// <param name="providerSearchData">Provider search data</param>
        public CiQuery(Jallavik.Cms.WebSearch.SearchData.ProviderSearchData providerSearchData)
        {
            // Takes the provider data as given; unlike the other constructor, it leaves Typed,
            // GroupBy and DocumentType at their defaults.
            this.m_searchReqData = providerSearchData;
        }

        /// <summary>
        /// Gets the typed portion of our search string
        /// </summary>
        /// <returns>Typed string</returns>
        public string GetTyped()
        {
            // The Typed helper works on the current search text, so Text must be set before this
            // call.
            Jallavik.Cms.WebSearch.SearchQueryTypes.Typed typedTyped = new Jallavik.Cms.WebSearch.SearchQueryTypes.Typed(this.m_text);
            if (typedTyped.IsTyped() == true)
            {
                SearchDocumentType type;
                // m_text is passed by reference, so this call can replace the stored search text.
                // The returned type then goes through GetTypeForDocumentType, which yields the
                // filter prefix and also updates DocumentType.
                type = typedTyped.GetDocumentType(ref m_text);
                return this.GetTypeForDocumentType(type);
            }
            else
            {
                // When no type prefix is found, the text and DocumentType stay unchanged and no
                // filter prefix is produced.
                return string.Empty;
            }
        }

        #region Properties

        /// <summary>
        /// Gets or sets the document type
        /// </summary>
        public SearchDocumentType DocumentType
        {
            // Also written as a side effect of GetTypeForDocumentType, so GetTyped and
            // MakeProviderDataForQuery can overwrite a value set here. PrepareSearchRuleText
            // passes it on when the text is weighted.
            get
            {
                return this.m_docType;
            }

            set
            {
                this.m_docType = value;
            }
        }

        /// <summary>
        /// Gets or sets the columns
        /// </summary>
        public string Columns
        {
            // SelectStatement appends its required columns to this same field, so reading
            // SelectStatement changes what Columns returns afterward.
            get
            {
                return this.m_columns;
            }

            set
            {
                this.m_columns = value;
            }
        }

        /// <summary>
        /// Gets or sets the query
        /// </summary>
        public string Query
        {
            // Builds the scope clause that GetCommand places after the search rule. For non-user
            // searches, the stored text (by default the language-and-searchable clause) is a
            // format string whose {0} receives the request data's LanguageId, which is separate
            // from the LanguageID property.
            get
            {
                if (m_searchReqData.SearchObjectType != SearchData.SearchForType.User)
                {
                    if (!this.m_searchReqData.Recursive)
                    {
                        // A non-recursive search is limited to the request folder. Example:
                        // LanguageId 1033, FolderId 12 and Recursive false give " and
                        // (@contentlanguage = 1033 ) and (@searchable = 1)  and ( @folderid64 =
                        // 12) ".
                        this.m_query = this.m_query + string.Format(" and ( @folderid64 = {0}) ", this.m_searchReqData.FolderId);
                    }

                    return string.Format(this.m_query, this.m_searchReqData.LanguageId);
                }
                else
                {
                    // User searches get no language, searchable or folder clause, so their
                    // commands from GetCommand carry no scope.
                    return string.Empty;
                }
            }

            set
            {
                // The value replaces the base clause and is later used as a format string. {0}
                // becomes the request LanguageId, and any other literal brace must be doubled, or
                // reading Query throws FormatException.
                this.m_query = value;
            }
        }

        /// <summary>
        /// Gets or sets the catalog's name
        /// </summary>
        public string CatalogName
        {
            get
            {
                return this.m_catalogName;
            }

            set
            {
                this.m_catalogName = value;
            }
        }

        /// <summary>
        /// Gets or sets ci flags
        /// </summary>
        public string CiFlags
        {
            get
            {
                return this.m_ciFlags;
            }

            set
            {
                this.m_ciFlags = value;
            }
        }

        /// <summary>
        /// Gets or sets maximum results
        /// </summary>
        public int MaxResults
        {
            get
            {
                return this.m_maxResults;
            }

            set
            {
                this.m_maxResults = value;
            }
        }

        /// <summary>
        /// Gets or sets the current page we are viewing
        /// </summary>
        public int CurrentPage
        {
            // Held apart from the request data's CurrentPage, which MakeProviderDataForQuery
            // copies from the request; setting one does not change the other.
            get
            {
                return this.m_currentPage;
            }

            set
            {
                this.m_currentPage = value;
            }
        }

        /// <summary>
        /// Gets or sets whether enumeration is allowed
        /// </summary>
        public bool AllowEnumeration
        {
            get
            {
                return this.m_allowEnumeration;
            }

            set
            {
                this.m_allowEnumeration = value;
            }
        }

        /// <summary>
        /// Gets or sets the define column to use
        /// </summary>
        public string DefineColumn
        {
            get
            {
                return this.m_defineColumn;
            }

            set
            {
                this.m_defineColumn = value;
            }
        }

        /// <summary>
        /// Gets or sets the dialect to use for our search
        /// </summary>
        public string Dialect
        {
            get
            {
                return this.m_dialect;
            }

            set
            {
                this.m_dialect = value;
            }
        }

        /// <summary>
        /// Gets or sets the number of rows we want
        /// </summary>
        public int FirstRows
        {
            get
            {
                return this.m_firstRows;
            }

            set
            {
                this.m_firstRows = value;
            }
        }

        /// <summary>
        /// Gets or sets a group by
        /// </summary>
        public string GroupBy
        {
            // MakeProviderDataForQuery sets this from the request and also stores the same value
            // in the request data.
            get
            {
                return this.m_groupBy;
            }

            set
            {
                this.m_groupBy = value;
            }
        }

        /// <summary>
        /// Gets or sets the language id to search in
        /// </summary>
        public int LanguageID
        {
            // Query formats its clause with the request data's LanguageId, not with this value.
            get
            {
                return this.m_languageId;
            }

            set
            {
                this.m_languageId = value;
            }
        }

        /// <summary>
        /// Gets or sets whether to search private content or not
        /// </summary>
        public bool PrivateSearch
        {
            get
            {
                return this.m_isPrivate;
            }

            set
            {
                this.m_isPrivate = value;
            }
        }

        /// <summary>
        /// Gets or sets what to optimize our query for
        /// </summary>
        public string OptimizeFor
        {
            get
            {
                return this.m_optimizeFor;
            }

            set
            {
                this.m_optimizeFor = value;
            }
        }

        /// <summary>
        /// Gets or sets how to order our results
        /// </summary>
        public string SortBy
        {
            get
            {
                return this.m_sortBy;
            }

            set
            {
                this.m_sortBy = value;
            }
        }
        #endregion Properties

        /// <summary>
        /// Gets the command needed to execute our query.  
        /// </summary>
        /// <returns>The command to execute our query.</returns>
        public string GetCommand()
        {
            // Picks one shape for the command: raw text for advanced user searches, an or of
            // keyword clauses for tag searches, a lexer-built rule text for ordinary text, or an
            // @All clause. Non-empty results other than the raw text end with Query. Text and the
            // request data must both be set before calling.
            string command = string.Empty;

            // Only a user search that is not a basic search, and whose text has '@' after its
            // first character, skips all rewriting. An '@' at index 0 does not count, because
            // IndexOf must be greater than 0.
            if (this.m_searchReqData.SearchObjectType == Jallavik.Cms.WebSearch.SearchData.SearchForType.User && this.m_text.IndexOf("@") > 0 && this.m_searchReqData.IsUserBasicSearch == false)
            {
                return m_text;
            }

            if (this.m_searchReqData.SearchObjectType == Jallavik.Cms.WebSearch.SearchData.SearchForType.Tags)
            {
                string tagCmd = string.Empty;
                // Each space-separated word becomes a @docKeyWords clause joined by or. Split
                // yields at least one element, so a trailing " or " exists and the cut below finds
                // it. Example: "red blue" builds " @docKeyWords red or  @docKeyWords blue or ",
                // which is cut and wrapped as " (  @docKeyWords red or  @docKeyWords blue ) ".
                // Repeated spaces produce empty words, and each empty word still adds a clause.
                string[] words = m_text.Split(' ');
                foreach (string word in words)
                {
                    tagCmd += " @docKeyWords " + word + " or ";
                }

                tagCmd = " ( " + tagCmd.Substring(0, tagCmd.LastIndexOf(" or ")) + " ) ";

                return tagCmd + this.Query;
            }

            // LexicalAnalyzer.Pattern matches either a double-quoted run with content or a run of
            // characters that are neither quotes nor code points up to U+0020. Text containing any
            // character above U+0020 other than a quote therefore takes the rule-text path.
            var rex = new System.Text.RegularExpressions.Regex(LexicalAnalyzer.Pattern);

            if (rex.IsMatch(m_text))
            {
                return this.PrepareSearchRuleText() + this.Query;
            }
            else
            {
                // Reached only for text made of spaces, control characters and bare quotes.
                // Non-empty text of that kind is still sent as an @All clause, while empty text
                // yields an empty command with no scope clause.
                if (m_text.Length > 0)
                {
                    command = "@All " + m_text + this.Query;
                }

                return command;
            }
        }

        /// <summary>
        /// Get string for the file query
        /// </summary>
        /// <returns>returns processed search string</returns>
        private string PrepareSearchRuleText()
        {
            // Weighted text is rendered entirely by CiWeighted from the document type and does not
            // pass through the lexer below.
            Jallavik.Cms.WebSearch.SearchQueryTypes.CiWeighted rankQuery = new Jallavik.Cms.WebSearch.SearchQueryTypes.CiWeighted(m_text);
            if (rankQuery.IsWeighted())
            {
                return rankQuery.GetText(this.m_docType);
            }
            else
            {
                // Wrapping in parentheses encloses the whole rule text in one outer pair, since
                // the lexer emits the parentheses as separate tokens. The wrapped form is stored
                // back into m_text, so Text returns it afterward.
                m_text = " ( " + m_text + " ) ";
                LexicalAnalyzer lexer = new LexicalAnalyzer(this.m_text);
                return this.GetText(this.m_docType, lexer);
            }
        }

        /// <summary>
        /// Full text parser
        /// </summary>
        /// <param name="docType">document type</param>
        /// <param name="lexer">lexer analyser</param>
        /// <returns>full text</returns>
        public string GetText(SearchDocumentType docType, LexicalAnalyzer lexer)
        {
            // Reads tokens until EndOfFile and appends a clause for each token type. Helpers
            // called from the cases read further tokens from the same lexer, and GetWordText steps
            // back one, so the next MoveNext here resumes just after what a case consumed. Words
            // and quotes become title-or-contents clauses. Operator cases first cut the last such
            // clause with BackTrackToNearestWord and then restate that operand inside their own
            // clause.
            string SearchRuleText = "";
            for (TokenType t = lexer.MoveNext(); t != TokenType.EndOfFile; t = lexer.MoveNext())
            {
                switch (t)
                {
                    // Weight tokens are handled as words. A run of consecutive words is joined
                    // with " and " after noise words are dropped. Example: "red blue" gives "
                    // ((@docTitle red and blue) OR  (@Contents red and blue)) " when neither is a
                    // noise word. A run made only of noise words yields "" and adds nothing.
                    case TokenType.Word:
                    case TokenType.Weight:
                        string wordText = GetWordText(lexer, true);
                        if (wordText != "")
                        {
                            SearchRuleText = SearchRuleText + " ((@docTitle " + wordText + ") OR  (@Contents " + wordText + ")) ";
                        }

                        break;
                    // Quoted text is normalized by GetQuotedText and searched in title or contents
                    // without noise filtering, so a lexeme with doubled inner spaces comes out as
                    // "big cat" in both halves.
                    case TokenType.QuotedString:
                        string quoteText = GetQuotedText(lexer);
                        SearchRuleText = SearchRuleText + " ((@docTitle " + quoteText + ") OR  (@Contents " + quoteText + ")) ";
                        break;
                    case TokenType.RegularExpression:
                        string regular = "";
                        // The #-prefixed key is paired with the next token. A quoted token is
                        // normalized by GetQuotedText; otherwise an unfiltered word run starts
                        // from that token's lexeme, whatever its type. Example: #name x* y renders
                        // as " ( #name x* y ) ".
                        string regularKey = lexer.Current;
                        if (lexer.MoveNext() == TokenType.QuotedString)
                        {
                            regular = GetQuotedText(lexer);
                        }
                        else
                        {
                            regular = GetWordText(lexer, false);
                        }

                        SearchRuleText = SearchRuleText + " ( " + regularKey + " " + regular + " ) ";
                        break;
                    case TokenType.Stem:
                        // Stem tokens, either a bare "**" or a lexeme ending in "**", are copied
                        // as written; for example, cat** gives " ( cat**) ".
                        string stemKey = lexer.Current;
                        SearchRuleText = SearchRuleText + " ( " + stemKey + ") ";
                        break;
                    case TokenType.Near:
                        // The left operand comes from the lexer's PreviousMatch. Example: text cat
                        // near dog, once wrapped, yields " (  ( cat near  dog)  ) ". The cat
                        // clause is added first, then cut by BackTrackToNearestWord and replaced
                        // by the near clause, assuming neither word is noise.
                        string nearKey = "";
                        if (lexer.PreviousMatch != null)
                        {
                            nearKey = lexer.PreviousMatch.Value;
                        }

                        // If the token after near is neither quoted nor a word, nearword stays
                        // empty and that token is consumed without output.
                        TokenType nearToken = lexer.MoveNext();
                        string nearword = "";
                        if (nearToken == TokenType.QuotedString)
                        {
                            nearword = GetQuotedText(lexer);
                        }
                        else if (nearToken == TokenType.Word)
                        {
                            nearword = GetWordText(lexer, true);
                        }

                        SearchRuleText = BackTrackToNearestWord(SearchRuleText);
                        SearchRuleText = SearchRuleText + "( " + nearKey + " near  " + nearword + ") ";
                        break;
                    case TokenType.AndNot:
                        // The lexer gives AndNot for not or ! right after and or &. That preceding
                        // and goes to the default case and appends "And", which disappears when
                        // BackTrackToNearestWord cuts back to the left word's clause. Example: cat
                        // and not dog yields " (   ((@docTitle cat and not @docTitle dog and not
                        // @Contents dog) OR  (@Contents cat and not @Contents dog and not
                        // @docTitle dog))  ) ".
                        string butKey = "";
                        if (lexer.PreviousMatch != null)
                        {
                            butKey = lexer.PreviousMatch.Value;
                        }

                        TokenType butToken = lexer.MoveNext();

                        string butText = "";
                        if (butToken == TokenType.QuotedString || butToken == TokenType.Word)
                        {
                            if (butToken == TokenType.QuotedString)
                            {
                                butText = GetQuotedText(lexer);
                            }
                            else
                            {
                                butText = GetWordText(lexer, true);
                            }

                            SearchRuleText = BackTrackToNearestWord(SearchRuleText);
                            SearchRuleText = SearchRuleText + " ((@docTitle " + butKey + " and not @docTitle " + butText + " and not @Contents " + butText + ") OR  (@Contents " + butKey + " and not @Contents " + butText + " and not @docTitle " + butText + ")) ";
                        }

                        break;
                    case TokenType.Not:
                        // The lexer gives Not only at the very start or right after "(". With the
                        // wrapped text, a leading not reaches here with an empty key, so not dog
                        // yields " ( (  not dog)  ) ". A following property is negated in place.
                        // Any other following token is consumed with no output.
                        string notTypedKey = "";
                        if (lexer.PreviousMatch != null)
                        {
                            notTypedKey = lexer.PreviousMatch.Value;
                        }

                        TokenType notToken = lexer.MoveNext();
                        string notText = "";
                        if (notToken == TokenType.QuotedString || notToken == TokenType.Word)
                        {
                            if (notToken == TokenType.QuotedString)
                            {
                                notText = GetQuotedText(lexer);
                            }
                            else
                            {
                                notText = GetWordText(lexer, true);
                            }

                            SearchRuleText = BackTrackToNearestWord(SearchRuleText);
                            if (notTypedKey != "(")
                            {
                                SearchRuleText = SearchRuleText + "( " + notTypedKey + " not " + notText + ") ";
                            }
                            else
                            {
                                SearchRuleText = SearchRuleText + "(  not " + notText + ") ";
                            }
                        }
                        else if (notToken == TokenType.Property)
                        {
                            // Example: not @size > 100 appends " not  ( @size > 100 ) " without
                            // cutting any earlier clause.
                            SearchRuleText = SearchRuleText + " not " + GetPropertyText(lexer);
                        }

                        break;
                    case TokenType.Property:
                        // Example: @size > 100 appends " ( @size > 100 ) "; GetPropertyText
                        // consumes the operator and value tokens.
                        SearchRuleText += GetPropertyText(lexer);
                        break;
                    case TokenType.LeftParenthesis:
                        // Parentheses are emitted with surrounding spaces, so the grouping in the
                        // user's text, plus the outer wrapping pair, carries into the rule text.
                        SearchRuleText += " ( ";
                        break;
                    case TokenType.RightParenthesis:
                        SearchRuleText += " ) ";
                        break;
                    default:
                        {
                            // Any other token type, such as And, Or, Any, Anonymous or
                            // InvalidCharacter, is written as its TokenType name rather than its
                            // lexeme, so | and or both become Or. Example: cat or dog gives " (
                            // ((@docTitle cat) OR  (@Contents cat)) Or ((@docTitle dog) OR
                            // (@Contents dog))  ) ". At the start, or just after the opening
                            // parenthesis, the name is written only when Provider.IsNoiseWord does
                            // not report it as noise.
                            if (SearchRuleText == "" || SearchRuleText.Trim() == "(")
                            {
                                if (Provider.IsNoiseWord(t.ToString()) == false)
                                {
                                    SearchRuleText += t.ToString();
                                }
                            }
                            else
                            {
                                SearchRuleText += t.ToString();
                            }
                        }

                        break;
                }
            }

            return SearchRuleText;
        }

        /// <summary>
        /// Back track to a certain point in the search rule text.
        /// </summary>
        /// <param name="searchRuleText">Search rule text</param>
        /// <returns>Search rule text</returns>
        private string BackTrackToNearestWord(string searchRuleText)
        {
            // Cuts the text from the last "((@docTitle" to its end. This drops the most recent
            // word, quoted or and-not clause, along with anything appended after it, so the
            // operator clause that follows can restate that operand. Text without such a clause
            // comes back unchanged. Example: " (  ((@docTitle cat) OR  (@Contents cat)) And"
            // becomes " (  ".
            int titleIndex = searchRuleText.LastIndexOf("((@docTitle");
            if (titleIndex >= 0)
            {
                searchRuleText = searchRuleText.Remove(titleIndex);
            }

            return searchRuleText;
        }

        /// <summary>
        /// Get property text
        /// </summary>
        /// <param name="lexer">LexicalAnalyzer object</param>
        /// <returns>property text</returns>
        private string GetPropertyText(LexicalAnalyzer lexer)
        {
            // Reads a property lexeme (one starting with @ or $) and its value from the tokens
            // after it. When the next lexeme is one of the comparison operators, the value is the
            // token after that: @size > 100 gives " ( @size > 100 ) ". Otherwise the next token is
            // itself the value: @title annual budget gives " ( @title annual budget ) ", since an
            // unfiltered word run keeps reading words. A value token that is neither quoted nor a
            // word leaves the value empty and is consumed.
            string typedKey = lexer.Current;
            string propText = "";
            string opText = "";
            TokenType propToken = lexer.MoveNext();
            opText = lexer.Current;
            if (IsOperator(opText.Trim()))
            {
                propToken = lexer.MoveNext();
                if (propToken == TokenType.QuotedString)
                {
                    propText = GetQuotedText(lexer);
                }
                else if (propToken == TokenType.Word)
                {
                    propText = GetWordText(lexer, false);
                }

                return " ( " + typedKey + " " + opText + " " + propText + " ) ";
            }
            else
            {
                if (propToken == TokenType.QuotedString)
                {
                    propText = GetQuotedText(lexer);
                }
                else if (propToken == TokenType.Word)
                {
                    propText = GetWordText(lexer, false);
                }

                return " ( " + typedKey + " " + propText + " ) ";
            }
        }

        /// <summary>
        /// Parse out a quote into CI usable terms
        /// </summary>
        /// <param name="lexer">TokenSplitter object</param>
        /// <returns>quote text</returns>
        private string GetQuotedText(LexicalAnalyzer lexer)
        {
            // Splits the lexeme on quotes and spaces, drops the empty pieces and rejoins the rest
            // with single spaces inside one pair of quotes. The lexer never puts a quote inside a
            // quoted lexeme, so only the outer pair is removed. A lexeme holding only spaces
            // between its quotes becomes an empty pair.
            string quoted = "\"";
            char[] trimChars = { '"', ' ' };
            string[] arrTerms = lexer.Current.Split(trimChars);
            for (int i = 0; i < arrTerms.Length; i++)
            {
                if (arrTerms[i] != "")
                {
                    quoted += arrTerms[i] + " ";
                }
            }

            quoted = quoted.Trim();

            quoted += "\"";
            return quoted;
        }

        /// <summary>
        /// Parses a normal word out which is nothing more then alpha numeric text.
        /// </summary>
        /// <param name="lexer">TokenSplitter object</param>
        /// <param name="checkNoise">check noise use</param>
        /// <returns>word text</returns>
        private string GetWordText(LexicalAnalyzer lexer, bool checkNoise)
        {
            // Collects the current lexeme and every Word token right after it. With checkNoise,
            // the pieces are filtered through Provider.IsNoiseWord and joined with " and ".
            // Without it, nothing is dropped and pieces are joined by single spaces. Example: red
            // big blue, with big a noise word, gives "red and blue" with the check and "red big
            // blue" without. The first lexeme is taken whatever its token type.
            string wordText = "";
            if (checkNoise)
            {
                if (!Provider.IsNoiseWord(lexer.Current))
                {
                    wordText = lexer.Current;
                }
            }
            else
            {
                wordText = lexer.Current;
            }

            while (lexer.MoveNext() == TokenType.Word)
            {
                if (checkNoise)
                {
                    if (!Provider.IsNoiseWord(lexer.Current))
                    {
                        if (wordText == "")
                        {
                            wordText += lexer.Current;
                        }
                        else
                        {
                            wordText += " and " + lexer.Current;
                        }
                    }
                }
                else
                {
                    wordText += " " + lexer.Current;
                }
            }

            // The loop always reads one token past the run, and stepping back leaves that token
            // for the caller's next MoveNext. Only the current match is restored, so after that
            // MoveNext the lexer's PreviousMatch reports the run's last word, which the near and
            // and-not cases read as their left operand. When the run ends the input, the next
            // MoveNext reports EndOfFile again.
            lexer.BackTrack();

            return wordText;
        }

        /// <summary>
        /// Tests whether the string is an operand operator 
        /// </summary>
        /// <param name="testString">the string to test</param>
        /// <returns>true or false</returns>
        private bool IsOperator(string testString)
        {
            // Exact, case-sensitive match against the operators array, so a lexeme joined to its
            // value, such as ">100", is not an operator.
            foreach (string op in operators)
            {
                if (testString == op)
                {
                    return true;
                }
            }

            return false;
        }

        /// <summary>
        /// Gets the select statement for our query
        /// </summary>
        public virtual string SelectStatement
        {
            // Appends each required column missing from Columns and stores the result back, so
            // Columns returns the extended list afterward. Presence is a case-sensitive substring
            // test, so a longer column name containing one of these counts as present. Columns
            // must be set first. Example: "DocTitle" becomes
            // "DocTitle,ContentID64,ContentLanguage,FolderID64,QuickLink,ContentType".
            get
            {
                if (this.m_columns.IndexOf("ContentID64") < 0)
                {
                    this.m_columns = this.m_columns + ",ContentID64";
                }

                if (this.m_columns.IndexOf("ContentLanguage") < 0)
                {
                    this.m_columns = this.m_columns + ",ContentLanguage";
                }

                if (this.m_columns.IndexOf("FolderID64") < 0)
                {
                    this.m_columns = this.m_columns + ",FolderID64";
                }

                if (this.m_columns.IndexOf("QuickLink") < 0)
                {
                    this.m_columns = this.m_columns + ",QuickLink";
                }

                if (this.m_columns.IndexOf("ContentType") < 0)
                {
                    this.m_columns = this.m_columns + ",ContentType";
                }

                return this.Columns;
            }

            set
            {
                // Setting goes through Columns, so both properties share one field.
                this.Columns = value;
            }
        }

        /// <summary>
        /// Gets the select count statement for our query
        /// </summary>
        public virtual string SelectCountStatement
        {
            // The base class supplies no count statement; derived queries can override this.
            get
            {
                return string.Empty;
            }
        }

        /// <summary>
        /// Gets the order by portion of our query
        /// </summary>
        public virtual string OrderByStatement
        {
	        // Normalizes the request's direction to "d" or "a" and writes it back into the request
	        // data before using it. Only "d" and "DESC" count as descending; "desc", "Descending"
	        // and null all fall to "a".
	        get
	        {
                if (m_searchReqData.OrderDirection == "d" || m_searchReqData.OrderDirection == "DESC")
                {
                    this.m_searchReqData.OrderDirection = "d";
                }
                else
                {
                    this.m_searchReqData.OrderDirection = "a"; //default
                }

                // A custom order column overrides OrderBy whenever CustomOrderBy differs from
                // string.Empty.
                if (this.m_searchReqData.CustomOrderBy == string.Empty)
                {
                    if (this.m_searchReqData.OrderBy == SearchData.WebSearchOrder.Rank)
                    {
                        // Rank order breaks ties by modification date in the same direction, e.g.
                        // " Rank[d], DateModified[d]".
                        return string.Format(" Rank[{0}], DateModified[{0}]", m_searchReqData.OrderDirection);
                    }
                    else
                    {
                        // Each listed order maps to one column with the normalized direction.
                        // Editor, Id and FolderId use the column names DocAuthor, ContentID64 and
                        // FolderId64. Example: Title with direction "DESC" gives " DocTitle[d]".
                        switch (this.m_searchReqData.OrderBy)
                        {
                            case SearchData.WebSearchOrder.DateCreated:
                                return string.Format(" DateCreated[{0}]", m_searchReqData.OrderDirection);
                            case SearchData.WebSearchOrder.DateModified:
                                return string.Format(" DateModified[{0}]", m_searchReqData.OrderDirection);
                            case SearchData.WebSearchOrder.GoLiveDate:
                                return string.Format(" GoLiveDate[{0}]", m_searchReqData.OrderDirection);
                            case SearchData.WebSearchOrder.Editor:
                                return string.Format(" DocAuthor[{0}]", m_searchReqData.OrderDirection);
                            case SearchData.WebSearchOrder.Id:
                                return string.Format(" ContentID64[{0}]", m_searchReqData.OrderDirection);
                            case SearchData.WebSearchOrder.Title:
                                return string.Format(" DocTitle[{0}]", m_searchReqData.OrderDirection);
                            case SearchData.WebSearchOrder.ContentLanguage:
                                return string.Format(" ContentLanguage[{0}]", m_searchReqData.OrderDirection);
                            case SearchData.WebSearchOrder.FolderId:
                                return string.Format(" FolderId64[{0}]", m_searchReqData.OrderDirection);
                            case SearchData.WebSearchOrder.ContentType:
                                return string.Format(" ContentType[{0}]", m_searchReqData.OrderDirection);
                            case SearchData.WebSearchOrder.MapLongitude:
                                return string.Format(" MapLongitude[{0}]", m_searchReqData.OrderDirection);
                            case SearchData.WebSearchOrder.MapLatitude:
                                return string.Format(" MapLatitude[{0}]", m_searchReqData.OrderDirection);
                            case SearchData.WebSearchOrder.FolderName:
                                return string.Format(" FolderName[{0}]", m_searchReqData.OrderDirection);
                            case SearchData.WebSearchOrder.MapAddress:
                                return string.Format(" MapAddress[{0}]", m_searchReqData.OrderDirection);
                            case SearchData.WebSearchOrder.ExpiryDate:
                                return string.Format(" ExpiryDate[{0}]", m_searchReqData.OrderDirection);
                            case SearchData.WebSearchOrder.ExpiryType:
                                return string.Format(" ExpiryType[{0}]", m_searchReqData.OrderDirection);
                            case SearchData.WebSearchOrder.TaxCategory:
                                return string.Format(" TaxCategory[{0}]", m_searchReqData.OrderDirection);
                            case SearchData.WebSearchOrder.CMSPath:
                                return string.Format(" CMSPath[{0}]", m_searchReqData.OrderDirection);
                            case SearchData.WebSearchOrder.MapDate:
                                return string.Format(" MapDate[{0}]", m_searchReqData.OrderDirection);
                            default:
                                // Any unlisted order value falls back to rank then date, always
                                // descending whatever direction was requested.
                                return " Rank[d], DateModified[d]";
                        }
                    }
                }
                else
                {
                    try
                    {
                        // Example: CustomOrderBy "Price" with direction "a" gives " Price[a]"; the
                        // name is inserted as given.
                        return string.Format(" {0}[{1}]", this.m_searchReqData.CustomOrderBy, this.m_searchReqData.OrderDirection);
                    }
                    catch (Exception)
                    {
                        return string.Format(" Rank[{0}], DateModified[{0}]", this.m_searchReqData.OrderDirection);
                    }
                }
	        }
        }

        /// <summary>
        /// Gets or sets the type of our search data request
        /// </summary>
        public string Typed
        {
            // Holds the content-type filter prefix that MakeProviderDataForQuery gets from
            // GetTypeForDocumentType. GetTyped returns such a prefix without storing it here.
            get
            {
                return this.m_typed;
            }

            set
            {
                this.m_typed = value;
            }
        }

        /// <summary>
        /// Gets or sets the search text
        /// </summary>
        public string Text
        {
            // GetTyped may replace this field, and PrepareSearchRuleText stores it back wrapped in
            // parentheses, so a read after those calls can differ from what was set.
            get
            {
                return this.m_text;
            }

            set
            {
                this.m_text = value;
            }
        }

        /// <summary>
        /// Given the SearchDocumentType type and the setting the querie's it returns the proper typed
        /// string for the given type.   Also, it sets the "m_type" to the appropriate SearchDocumentType.
        /// </summary>
        /// <param name="type">The type we are search for.</param>
        /// <returns>The "typed" string.</returns>
        protected string GetTypeForDocumentType(SearchDocumentType type)
        {
            // Maps a document type to a content-type filter ending in " and ", ready to go in
            // front of further conditions, and records the type in DocumentType. all gives an
            // empty filter but is still recorded. Any unlisted type gives an empty filter and
            // leaves DocumentType unchanged. pageBuilder filters on @contentsubtype instead of
            // @contenttype.
            switch (type)
            {
                case SearchDocumentType.all:
                    DocumentType = SearchDocumentType.all;
                    return string.Empty;
                case SearchDocumentType.documents:
                    DocumentType = SearchDocumentType.documents;
                    return " ( @contenttype = 101 or @contenttype = 9101) and ";
                case SearchDocumentType.html:
                    DocumentType = SearchDocumentType.html;
                    return " ( @contenttype = 1 or @contenttype = 2 or @contenttype = 9001 or @contenttype = 9002) and ";
                case SearchDocumentType.images:
                    DocumentType = SearchDocumentType.images;
                    return " ( @contenttype = 106 or @contenttype = 9106 ) and ";
                case SearchDocumentType.multiMedia:
                    DocumentType = SearchDocumentType.multiMedia;
                    return " ( @contenttype = 104 or @contenttype = 9104 ) and ";
                case SearchDocumentType.discussionForum:
                    DocumentType = SearchDocumentType.discussionForum;
                    return " ( @contenttype = 1111 ) and ";
                case SearchDocumentType.products:
                    DocumentType = SearchDocumentType.products;
                    return " ( @contenttype = 3333 ) and ";
                case SearchDocumentType.pageBuilder:
                    DocumentType = SearchDocumentType.pageBuilder;
                    return " ( @contentsubtype = 1 ) and ";
                default:
                    return string.Empty;
            }
        }

        /// <summary>
        /// Constructs the provider data for our query
        /// </summary>
        /// <param name="requestData">The request that came from content block.</param>
        public void MakeProviderDataForQuery(SearchData.SearchRequestData requestData)
        {
            // Copies the request field by field into a fresh ProviderSearchData; FolderID and
            // LanguageID map to FolderId and LanguageId. The copy then replaces any earlier
            // request data.
            Jallavik.Cms.WebSearch.SearchData.ProviderSearchData tempSearchReqData = new Jallavik.Cms.WebSearch.SearchData.ProviderSearchData();
            tempSearchReqData.Category = requestData.Category;
            tempSearchReqData.CurrentPage = requestData.CurrentPage;
            tempSearchReqData.CustomDirs = requestData.CustomDirs;
            tempSearchReqData.CustomOrderBy = requestData.CustomOrderBy;
            tempSearchReqData.EnablePaging = requestData.EnablePaging;
            tempSearchReqData.FolderId = requestData.FolderID;
            tempSearchReqData.FriendsOnly = requestData.FriendsOnly;
            tempSearchReqData.GroupBy = requestData.GroupBy;
            tempSearchReqData.IncludeSuggestedResults = requestData.IncludeSuggestedResults;
            tempSearchReqData.IsUserBasicSearch = requestData.IsUserBasicSearch;
            tempSearchReqData.LanguageId = requestData.LanguageID;
            tempSearchReqData.MultipleFolders = requestData.MultipleFolders;
            tempSearchReqData.OrderBy = requestData.OrderBy;

            // The direction enum becomes the letter form OrderByStatement expects: Ascending gives
            // "a", and every other value gives "d".
            if (requestData.OrderDirection == SearchData.WebSearchOrderByDirection.Ascending)
            {
                tempSearchReqData.OrderDirection = "a";
            }
            else
            {
                tempSearchReqData.OrderDirection = "d";
            }

            tempSearchReqData.PageSize = requestData.PageSize;
            tempSearchReqData.Recursive = requestData.Recursive;
            tempSearchReqData.SearchFor = requestData.SearchFor;
            tempSearchReqData.SearchObjectType = requestData.SearchObjectType;
            tempSearchReqData.SearchSynonyms = requestData.SearchSynonyms;
            // The text is copied into the request data only; Text on this query is not set from
            // it.
            tempSearchReqData.SearchText = requestData.SearchText;
            tempSearchReqData.TaxOperator = requestData.TaxOperator;
            tempSearchReqData.UserId = requestData.UserId;
            // Also sets DocumentType from SearchFor, as a side effect of GetTypeForDocumentType.
            this.Typed = this.GetTypeForDocumentType(requestData.SearchFor);
            this.GroupBy = requestData.GroupBy;
            this.SearchQueryRequest = tempSearchReqData;
        }

        /// <summary>
        /// Sets the query request data
        /// </summary>
        public SearchData.ProviderSearchData SearchQueryRequest
        {
            set
            {
                // Query, GetCommand and OrderByStatement dereference this request data, so it must
                // be set, through a constructor or here, before they run.
                this.m_searchReqData = value;
            }
        }
    }
}
