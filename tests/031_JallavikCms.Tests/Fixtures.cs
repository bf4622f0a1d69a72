using System;
using System.Collections.Generic;
using System.Globalization;
using System.Text;
using Jallavik.Cms.BusinessObjects.Localization;
using Jallavik.Cms.Common;
using Jallavik.Cms.Localization;
using Jallavik.Cms.Search;
using Jallavik.Cms.Search.Expressions;

namespace Jallavik.Cms.WebSearch.Tests
{
    /// <summary>The request App.config maps: English content.</summary>
    public class TestRequestInfoProvider : IRequestInfoProvider
    {
        public EkRequestInformation GetRequestInformation()
        {
            return new EkRequestInformation { ContentLanguage = 1033, DefaultContentLanguage = 1033 };
        }
    }

    /// <summary>The site's locales: English only (search criteria take their default locale).</summary>
    public class TestLocaleManager : ILocaleManager
    {
        public EkRequestInformation RequestInformation { get; set; }

        public LocaleData GetItem(int id)
        {
            // Only id 1033 resolves; any other id gets null.
            return id == 1033 ? new LocaleData(1033, 1033, "English", "English", false, "en-US", "en-US", "en-US", "en", "en-US", "us.gif", "/us.gif", 0, LanguageState.Active) : null;
        }

        /// <summary>
        /// Each remaining member throws NotSupportedException, so a path that reaches one fails at
        /// once instead of answering.
        /// </summary>
        public LocaleData Add(LocaleData data) { throw new NotSupportedException(); }
        public LocaleData Update(LocaleData data) { throw new NotSupportedException(); }
        public void Delete(int id) { throw new NotSupportedException(); }
        public List<LocaleData> GetList(Criteria<LocaleProperty> criteria) { throw new NotSupportedException(); }
        public List<LocaleData> GetListRef(ref Criteria<LocaleProperty> criteria) { throw new NotSupportedException(); }
        public LocaleData FindLocale(List<LocaleData> list, int id) { throw new NotSupportedException(); }
        public LocaleData GetEnabledLocale(int id) { throw new NotSupportedException(); }
        public List<LocaleData> GetEnabledLocales() { throw new NotSupportedException(); }
        public List<LocaleData> GetEnabledLocales(List<int> ids) { throw new NotSupportedException(); }
        public CultureInfo GetCultureByJallavik(int culture) { throw new NotSupportedException(); }
        public bool IsLocaleUsed(int id) { throw new NotSupportedException(); }
        public bool IsFallbackLocale(int id) { throw new NotSupportedException(); }
        public int GetContentLanguage(long contentId, int preferredLanguageId) { throw new NotSupportedException(); }
    }

    /// <summary>The site's search registration App.config maps: none yet.</summary>
    public class TestSearchSettings : ISearchSettings
    {
        public EkRequestInformation RequestInformation { get; set; }

        public SearchSettingsData GetItem()
        {
            // The same Empty value is handed back on every call.
            return SearchSettingsData.Empty;
        }
    }

    /// <summary>
    /// The search provider App.config maps in place of the search server: keeps the criteria it is
    /// given and answers with Response.
    /// </summary>
    public class RecordingSearchProvider : ISearchProvider
    {
        public static KeywordSearchCriteria LastCriteria;

        /// <summary>
        /// The same instance answers every search until a test replaces it.
        /// </summary>
        public static SearchResponseData Response = new SearchResponseData();

        public SearchResponseData Search(KeywordSearchCriteria criteria)
        {
            // Overwrites the criteria of any earlier search, so only the latest can be checked.
            LastCriteria = criteria;
            return Response;
        }

        public SearchResponseData Search(AdvancedSearchCriteria criteria)
        {
            // Advanced searches are not recorded; one that reaches this provider throws.
            throw new NotSupportedException();
        }
    }

    /// <summary>Writes an expression tree, e.g. And(=(language,1033),Contains(taxcategory,"Cars")).</summary>
    internal class TreeWriter : ExpressionVisitor
    {
        private readonly StringBuilder text = new StringBuilder();

        public static string Write(Expression expression)
        {
            // A fresh writer per call, so the text starts empty.
            var writer = new TreeWriter();
            expression.Accept(writer);
            return writer.text.ToString();
        }

        /// <summary>
        /// Sends a node whose static type is Expression back through Accept, which calls the
        /// overload for its real type.
        /// </summary>
        public override void Visit(Expression expression) { expression.Accept(this); }

        private void Node(string name, params Expression[] operands)
        {
            // Writes the name, then each operand, in parentheses, e.g. =(language,1033).
            text.Append(name).Append('(');
            for (int i = 0; i < operands.Length; i++)
            {
                // Commas go only between operands, none after the last.
                if (i > 0) text.Append(',');
                operands[i].Accept(this);
            }
            text.Append(')');
        }

        /// <summary>
        /// Binary nodes print Left before Right.
        /// </summary>
        public override void Visit(AndExpression e) { Node("And", e.Left, e.Right); }
        public override void Visit(OrExpression e) { Node("Or", e.Left, e.Right); }
        public override void Visit(NotExpression e) { Node("Not", e.Expression); }
        public override void Visit(EqualsExpression e) { Node("=", e.Left, e.Right); }
        public override void Visit(NotEqualsExpression e) { Node("!=", e.Left, e.Right); }
        public override void Visit(GreaterThanExpression e) { Node(">", e.Left, e.Right); }
        public override void Visit(LessThanExpression e) { Node("<", e.Left, e.Right); }
        public override void Visit(ContainsExpression e) { Node("Contains", e.Property, e.Phrase); }
        public override void Visit(KeywordExpression e) { Node("Keyword", e.Property, e.Phrase); }
        /// <summary>
        /// Property names are written bare, e.g. language or taxcategory.
        /// </summary>
        public override void Visit(StringPropertyExpression e) { text.Append(e.Name); }
        public override void Visit(IntegerPropertyExpression e) { text.Append(e.Name); }
        public override void Visit(DecimalPropertyExpression e) { text.Append(e.Name); }
        /// <summary>
        /// Integer and decimal values are written without quotes.
        /// </summary>
        public override void Visit(IntegerValueExpression e) { text.Append(e.Value); }
        public override void Visit(DecimalValueExpression e) { text.Append(e.Value); }
        /// <summary>
        /// Both kinds of string value print the same way, wrapped in double quotes, e.g. "Cars".
        /// </summary>
        public override void Visit(StringValueExpression e) { text.Append('"').Append(e.Value).Append('"'); }
        public override void Visit(QuotedStringValueExpression e) { text.Append('"').Append(e.Value).Append('"'); }
    }
}
