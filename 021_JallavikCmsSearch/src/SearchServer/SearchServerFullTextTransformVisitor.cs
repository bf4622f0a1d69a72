/*
 * Rebuilds a query expression tree into a form for Search Server full-text queries. Scope nodes
 * become equality tests on the scope property, and containment nodes are marked for inflectional
 * or thesaurus forms. Keyword and thesaurus terms are widened with synonyms from the synonym sets
 * of the request language. Transform first joins the configured scopes onto the query and then
 * walks it. Each Visit method writes its rebuilt node into Tree, and the caller reads Tree
 * straight after each child's Accept, so Tree serves as a one-slot return value shared across the
 * whole recursion.
 */
using System;
using System.Collections.Generic;
using Jallavik.Cms.Search;
using Jallavik.Cms.Search.Expressions;
using Jallavik.Cms.Search.SearchServer.Expressions;

namespace Jallavik.Cms.Search.SearchServer
{
    /// <summary>
    /// The result of a walk is left in the Tree property rather than returned, and Tree holds only
    /// the most recent result, so each new Transform call overwrites the previous output.
    /// </summary>
    internal class SearchServerFullTextTransformVisitor : ExpressionVisitor
    {
        #region Public Properties

        /// <summary>
        /// After Transform, this holds the root of the rebuilt tree; it stays null if nothing has
        /// been visited yet.
        /// </summary>
        internal Expression Tree { get; set; }
        #endregion

        #region Public Constructors

        /// <summary>
        /// Search settings and the synonym sets for languageId are loaded up front, so synonym
        /// lookups during the walk only read in-memory lists; scopes may be null or empty, in which
        /// case Transform adds no scope filter.
        /// </summary>
        public SearchServerFullTextTransformVisitor(List<ScopeExpression> scopes, int languageId)
        {
            this.Tree = null;
            // Synonym expansion is on by default; only the negation visitors switch it off, and
            // only for the length of their subtree.
            this.applySynonyms = true;

            this.scopes = scopes;

            ObjectFactory.GetRequestInfoProvider().GetRequestInformation();

            SearchServerSettingsManager settingsManager = new SearchServerSettingsManager();

            this.searchSettingsData = settingsManager.GetItem();

            this.synonymSets = ObjectFactory.GetSynonyms().GetList(languageId);

            /* SCOPE RESOLVER */
            this.scopeResolver = new SharePointScopeResolver(this.searchSettingsData);
        }

        #endregion

        #region Public Methods

        /// <summary>
        /// Example: scopes A and B with query Q become (A | B).And(Q) before the walk, one scope A
        /// gives A.And(Q), and with no scopes Q is walked unchanged.
        /// </summary>
        public void Transform(Expression expression)
        {
            Expression scopeExpression = null;

            if (this.scopes != null && this.scopes.Count > 0)
            {
                foreach (ScopeExpression scope in this.scopes)
                {
                    // The first scope seeds the accumulator, because there is nothing to join it
                    // with yet; every later scope is joined with the Expression | operator.
                    if (scopeExpression == null)
                    {
                        scopeExpression = scope;
                    }
                    else
                    {
                        scopeExpression |= scope;
                    }
                }

                expression = scopeExpression.And(expression);
            }

            this.Visit(expression);
        }

        /// <summary>
        /// This is the double-dispatch entry point: Accept calls back the Visit overload that
        /// matches the node's runtime type.
        /// </summary>
        public override void Visit(Expression expression)
        {
            expression.Accept(this);
        }

        /// <summary>
        /// The left result must be copied out of Tree before the right child is visited, because
        /// that visit overwrites Tree; every binary visitor below follows the same order.
        /// </summary>
        public override void Visit(AndExpression expression)
        {
            expression.Left.Accept(this);
            Expression left = this.Tree;

            expression.Right.Accept(this);
            Expression right = this.Tree;

            Tree = new AndExpression(left, right);
        }

        public override void Visit(OrExpression expression)
        {
            expression.Left.Accept(this);
            Expression left = this.Tree;

            expression.Right.Accept(this);
            Expression right = this.Tree;

            Tree = new OrExpression(left, right);
        }

        /// <summary>
        /// Calling the node's Accept routes to the typed property overload, and each typed overload
        /// then builds a new node with the same name.
        /// </summary>
        public override void Visit(PropertyExpression expression)
        {
            expression.Accept(this);
        }

        /// <summary>
        /// The typed property and value visits each build a fresh node of the same type from the
        /// original name or value, so the input tree is left untouched.
        /// </summary>
        public override void Visit(DecimalPropertyExpression expression)
        {
            Tree = new DecimalPropertyExpression(expression.Name);
        }

        public override void Visit(IntegerPropertyExpression expression)
        {
            Tree = new IntegerPropertyExpression(expression.Name);
        }

        public override void Visit(BooleanPropertyExpression expression)
        {
            Tree = new BooleanPropertyExpression(expression.Name);
        }

        public override void Visit(DatePropertyExpression expression)
        {
            Tree = new DatePropertyExpression(expression.Name);
        }

        public override void Visit(StringPropertyExpression expression)
        {
            Tree = new StringPropertyExpression(expression.Name);
        }

        public override void Visit(IntegerValueExpression expression)
        {
            Tree = new IntegerValueExpression(expression.Value);
        }

        public override void Visit(StringValueExpression expression)
        {
            Tree = new StringValueExpression(expression.Value);
        }

        public override void Visit(DecimalValueExpression expression)
        {
            Tree = new DecimalValueExpression(expression.Value);
        }

        public override void Visit(BooleanValueExpression expression)
        {
            Tree = new BooleanValueExpression(expression.Value);
        }

        public override void Visit(DateValueExpression expression)
        {
            Tree = new DateValueExpression(expression.Value);
        }

        public override void Visit(EqualsExpression expression)
        {
            expression.Left.Accept(this);
            Expression left = this.Tree;

            expression.Right.Accept(this);
            Expression right = this.Tree;

            Tree = new EqualsExpression(left, right);
        }

        public override void Visit(NotEqualsExpression expression)
        {
            // The flag is saved and then restored on exit. As a result, a negation nested inside
            // another keeps synonyms off until the outermost one ends, and any node visited after
            // this one gets expansion again.
            bool previousApplySynonyms = this.applySynonyms;
            this.applySynonyms = false;
            expression.Left.Accept(this);
            Expression left = this.Tree;

            expression.Right.Accept(this);
            Expression right = this.Tree;

            Tree = new NotEqualsExpression(left, right);
            this.applySynonyms = previousApplySynonyms;
        }

        public override void Visit(LessThanExpression expression)
        {
            expression.Left.Accept(this);
            Expression left = this.Tree;

            expression.Right.Accept(this);
            Expression right = this.Tree;

            Tree = new LessThanExpression(left, right);
        }

        public override void Visit(GreaterThanExpression expression)
        {
            expression.Left.Accept(this);
            Expression left = this.Tree;

            expression.Right.Accept(this);
            Expression right = this.Tree;

            Tree = new GreaterThanExpression(left, right);
        }

        public override void Visit(NotExpression expression)
        {
            // Example: NOT(Keyword "car") is rebuilt as NOT(Keyword "car") without synonym
            // alternatives, because applySynonyms is false while the child is visited.
            bool previousApplySynonyms = this.applySynonyms;
            this.applySynonyms = false;
            expression.Expression.Accept(this);
            Expression child = this.Tree;

            Tree = new NotExpression(child);
            this.applySynonyms = previousApplySynonyms;
        }

        public override void Visit(GreaterThanOrEqualsExpression expression)
        {
            expression.Left.Accept(this);
            Expression left = this.Tree;

            expression.Right.Accept(this);
            Expression right = this.Tree;

            Tree = new GreaterThanOrEqualsExpression(left, right);
        }

        public override void Visit(LessThanOrEqualsExpression expression)
        {
            expression.Left.Accept(this);
            Expression left = this.Tree;

            expression.Right.Accept(this);
            Expression right = this.Tree;

            Tree = new LessThanOrEqualsExpression(left, right);
        }

        public override void Visit(IsNullExpression expression)
        {
            expression.Property.Accept(this);
            // The as cast yields null if the property visit left something other than a
            // PropertyExpression in Tree.
            PropertyExpression input = this.Tree as PropertyExpression;

            Tree = new IsNullExpression(input);
        }

        public override void Visit(IsNotNullExpression expression)
        {
            expression.Property.Accept(this);
            PropertyExpression input = this.Tree as PropertyExpression;

            Tree = new IsNotNullExpression(input);
        }

        public override void Visit(KeywordExpression expression)
        {
            PropertyExpression propertyTree = null;

            // A keyword with no property keeps a null property in the rebuilt node, and the same
            // null is passed to every synonym keyword.
            if (expression.Property != null)
            {
                this.Visit(expression.Property);
                propertyTree = this.Tree as PropertyExpression;
            }

            this.Visit(expression.Phrase);
            // This cast throws InvalidCastException if visiting the phrase produced a value node
            // that is not a string value.
            ValueExpression<string> stringValueExpression = (ValueExpression<string>)this.Tree;

            // The rebuilt keyword keeps the mode of the original keyword.
            Expression interim = new KeywordExpression(propertyTree, stringValueExpression.Value, expression.Mode);

            if (this.applySynonyms)
            {
                // Find returns the first synonym set that contains the word, or null, so any later
                // sets that contain the same word are ignored. Example: the phrase "car" with the
                // set {car, auto, vehicle} becomes car (original mode) | auto | vehicle, and each
                // added term uses AllKeywords mode.
                var ss = this.synonymSets.Find(s => s.Contains(stringValueExpression.Value));

                if (ss != null)
                {
                    foreach (SynonymSetTerm sstItem in ss.Terms)
                    {
                        // The case-insensitive comparison skips the original word, so it is not
                        // ORed in a second time.
                        if (sstItem.Term.ToLower() != stringValueExpression.Value.ToLower())
                        {
                            interim |=
                                new KeywordExpression(
                                    propertyTree,
                                    sstItem.Term,
                                    KeywordMode.AllKeywords);
                        }
                    }
                }
            }
            
            Tree = interim;
        }

        public override void Visit(ContainsExpression expression)
        {
            PropertyExpression propertyTree = null;

            if (expression.Property != null)
            {
                this.Visit(expression.Property);
                propertyTree = this.Tree as PropertyExpression;
            }

            this.Visit(expression.Phrase);
            ValueExpression<string> wordValueExpression = (ValueExpression<string>)this.Tree;

            // Inflectional wraps the word in InflectionalStringValueExpression, Thesaurus keeps a
            // plain containment and may gain synonym alternatives, and any other form is copied as
            // is.
            if (expression.Forms == WordForms.Inflectional)
            {
                Tree = new ContainsExpression(
                    propertyTree,
                    new InflectionalStringValueExpression(wordValueExpression.Value));
            }
            else if (expression.Forms == WordForms.Thesaurus)
            {
                // This follows the keyword expansion, except that each synonym becomes its own
                // ORed containment on the same property and no mode is carried.
                Tree = new ContainsExpression(propertyTree, wordValueExpression);

                if (this.applySynonyms)
                {
                    var ss = this.synonymSets.Find(s => s.Contains(wordValueExpression.Value));

                    if (ss != null)
                    {
                        foreach (SynonymSetTerm sstItem in ss.Terms)
                        {
                            if (sstItem.Term.ToLower() != wordValueExpression.Value.ToLower())
                            {
                                Tree |= new ContainsExpression(propertyTree, new StringValueExpression(sstItem.Term));
                            }
                        }
                    }
                }
            }
            else
            {
                Tree = new ContainsExpression(propertyTree, wordValueExpression);
            }
        }

        public override void Visit(ScopeExpression expression)
        {
            // A scope is replaced by an equality test on the scope property, and its value is
            // supplied by the SharePoint scope resolver built from the search settings.
            StringPropertyExpression property = new StringPropertyExpression(SearchType.ScopePropertyName);
            StringValueExpression value = new StringValueExpression(this.scopeResolver.Resolve(expression));

            Tree = new EqualsExpression(property, value);
        }

        public override void Visit(DefaultScopeExpression expression)
        {
            // A default scope is resolved and rewritten the same way as an explicit scope.
            StringPropertyExpression property = new StringPropertyExpression(SearchType.ScopePropertyName);
            StringValueExpression value = new StringValueExpression(this.scopeResolver.Resolve(expression));

            Tree = new EqualsExpression(property, value);
        }

        public override void Visit(QuotedStringValueExpression expression)
        {
            Tree = new QuotedStringValueExpression(expression.Value);
        }
        #endregion
        #region Private Fields

        /// <summary>
        /// This is true while the walk is outside any NOT or not-equals subtree; only the keyword
        /// and thesaurus-containment visits read it.
        /// </summary>
        private bool applySynonyms; // This feels like the wrong place for this information. It really should be kept out of visitor. Logic that uses it should be somewhere else.

        private SearchServerSettingsData searchSettingsData;
        private List<ScopeExpression> scopes;
        /// <summary>
        /// These sets are loaded once for the constructor's language and searched in order on every
        /// expandable keyword or thesaurus containment.
        /// </summary>
        private List<SynonymSet> synonymSets;

        private SharePointScopeResolver scopeResolver;

        #endregion
    }
}
