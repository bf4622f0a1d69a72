/*
 * Rebuilds a search expression tree into a new tree for the SharePoint Search Server 2010
 * full-text path, one node at a time. Each Visit override visits the node's children first, reads
 * the rebuilt child from Tree, and then writes its own rebuilt node back to Tree, so Tree acts as
 * a shared return slot. Callers construct the visitor, call Transform, and then read Tree. Along
 * the way, configured scopes are folded into the query, and keyword and contains phrases can be
 * expanded with synonym terms. Scope nodes are turned into equality tests on a "scope" property.
 */
using Jallavik.Cms.Search.Expressions;
using System;
using System.Collections.Generic;
using System.Linq;

namespace Jallavik.Cms.Search.SS2010
{
    using Jallavik.Cms.Search.Expressions;
    using Jallavik.Cms.Search.SS2010.Expressions;

    class SS2010FullTextTransformVisitor : ExpressionVisitor
    {
        /// <summary>
        /// Loaded once in the constructor and used only to build the scope resolver.
        /// </summary>
        private SearchServerSettingsData searchSettingsData;

        /// <summary>
        /// Holds the result of the most recent Visit call; each override overwrites it, so it must
        /// be read before the next child is visited.
        /// </summary>
        internal Expression Tree
        {
            get;
            set;
        }

        /// <summary>
        /// When non-null and non-empty, these scopes are OR-combined and then ANDed with the query
        /// in Transform.
        /// </summary>
        private List<ScopeExpression> scopes;
        /// <summary>
        /// Synonym sets for the constructor's language id, loaded once and searched for every
        /// keyword or contains phrase.
        /// </summary>
        private List<SynonymSet> synonymSets;
        private SharePointScopeResolver scopeResolver;
        /// <summary>
        /// Starts true; the negating visits switch it off for their subtree and put the previous
        /// value back afterwards.
        /// </summary>
        private bool applySynonyms;

        public SS2010FullTextTransformVisitor(List<ScopeExpression> scopes, int languageId)
        {
            this.Tree = null;
            this.applySynonyms = true;

            this.scopes = scopes;

            IRequestInfoProvider requestInfo = ObjectFactory.GetRequestInfoProvider();
            requestInfo.GetRequestInformation();

            SearchServerSettingsManager bandGeekUf = new SearchServerSettingsManager();
            this.searchSettingsData = bandGeekUf.GetItem();

            // Synonyms are fetched per language, so a visitor built for one language id only
            // expands terms with that language's sets.
            this.synonymSets = ObjectFactory.GetSynonyms().GetList(languageId);
            this.scopeResolver = new SharePointScopeResolver(this.searchSettingsData);
        }

        public void Transform(Expression expression)
        {
            #region apply scope expression

            // With scopes A and B and query Q, the query becomes (A | B) AND Q; with a null or
            // empty list, Q is visited unchanged.
            if (this.scopes != null && this.scopes.Count > 0)
            {
                Expression scopeExpression = null;
                foreach (ScopeExpression scope in this.scopes)
                {
                    if (scopeExpression == null)
                    {
                        scopeExpression = scope;
                    }
                    else
                    {
                        // The first scope seeds the running expression, and each later scope is
                        // folded in with the | operator.
                        scopeExpression |= scope;
                    }
                }

                // The combined scopes go on the left, so they are visited before the caller's
                // expression.
                expression = scopeExpression.And(expression);
            }

            #endregion

            // Visiting the whole tree leaves the rebuilt result in Tree.
            this.Visit(expression);
        }

        public override void Visit(Expression expression)
        {
            expression.Accept(this);
        }

        public override void Visit(AndExpression expression)
        {
            // The left result must be copied out of Tree before the right side is visited, because
            // that visit overwrites Tree.
            expression.Left.Accept(this);

            Expression left = this.Tree;

            expression.Right.Accept(this);

            Expression right = this.Tree;

            this.Tree = new AndExpression(left, right);
        }

        public override void Visit(OrExpression expression)
        {
            expression.Left.Accept(this);

            Expression left = this.Tree;

            expression.Right.Accept(this);

            Expression right = this.Tree;

            this.Tree = new OrExpression(left, right);
        }

        public override void Visit(PropertyExpression expression)
        {
            expression.Accept(this);
        }

        /// <summary>
        /// Property nodes are rebuilt as fresh instances that carry only the name.
        /// </summary>
        public override void Visit(DecimalPropertyExpression expression)
        {
            this.Tree = new DecimalPropertyExpression(expression.Name);
        }

        public override void Visit(IntegerPropertyExpression expression)
        {
            this.Tree = new IntegerPropertyExpression(expression.Name);
        }

        public override void Visit(BooleanPropertyExpression expression)
        {
            this.Tree = new BooleanPropertyExpression(expression.Name);
        }

        public override void Visit(DatePropertyExpression expression)
        {
            this.Tree = new DatePropertyExpression(expression.Name);
        }

        public override void Visit(StringPropertyExpression expression)
        {
            this.Tree = new StringPropertyExpression(expression.Name);
        }

        /// <summary>
        /// Value nodes are likewise rebuilt as fresh instances that carry only the value.
        /// </summary>
        public override void Visit(IntegerValueExpression expression)
        {
            this.Tree = new IntegerValueExpression(expression.Value);
        }

        public override void Visit(StringValueExpression expression)
        {
            this.Tree = new StringValueExpression(expression.Value);
        }

        public override void Visit(DecimalValueExpression expression)
        {
            this.Tree = new DecimalValueExpression(expression.Value);
        }

        public override void Visit(BooleanValueExpression expression)
        {
            this.Tree = new BooleanValueExpression(expression.Value);
        }

        public override void Visit(DateValueExpression expression)
        {
            this.Tree = new DateValueExpression(expression.Value);
        }

        public override void Visit(EqualsExpression expression)
        {
            expression.Left.Accept(this);

            Expression left = this.Tree;

            expression.Right.Accept(this);

            Expression right = this.Tree;

            this.Tree = new EqualsExpression(left, right);
        }

        public override void Visit(NotEqualsExpression expression)
        {
            // Synonym expansion is turned off for both operands, so a phrase under a not-equals
            // test is not widened into an OR of its synonyms.
            bool oldApplySynonyms = this.applySynonyms;
            this.applySynonyms = false;

            expression.Left.Accept(this);

            Expression left = this.Tree;

            expression.Right.Accept(this);

            Expression right = this.Tree;

            this.Tree = new NotEqualsExpression(left, right);

            // Putting back the saved value, rather than setting true, keeps expansion off when
            // this node sits inside another negated subtree.
            this.applySynonyms = oldApplySynonyms;
        }

        public override void Visit(LessThanExpression expression)
        {
            expression.Left.Accept(this);

            Expression left = this.Tree;

            expression.Right.Accept(this);

            Expression right = this.Tree;

            this.Tree = new LessThanExpression(left, right);
        }

        public override void Visit(GreaterThanExpression expression)
        {
            expression.Left.Accept(this);

            Expression left = this.Tree;

            expression.Right.Accept(this);

            Expression right = this.Tree;

            this.Tree = new GreaterThanExpression(left, right);
        }

        public override void Visit(NotExpression expression)
        {
            // A negated keyword is not expanded, so NOT "car" stays a single term instead of
            // becoming NOT ("car" OR its synonyms).
            bool oldApplySynonyms = this.applySynonyms;
            this.applySynonyms = false;

            expression.Expression.Accept(this);

            Expression innerExpression = this.Tree;

            this.Tree = new NotExpression(innerExpression);

            this.applySynonyms = oldApplySynonyms;
        }

        public override void Visit(GreaterThanOrEqualsExpression expression)
        {
            expression.Left.Accept(this);

            Expression left = this.Tree;

            expression.Right.Accept(this);

            Expression right = this.Tree;

            this.Tree = new GreaterThanOrEqualsExpression(left, right);
        }

        public override void Visit(LessThanOrEqualsExpression expression)
        {
            expression.Left.Accept(this);

            Expression left = this.Tree;

            expression.Right.Accept(this);

            Expression right = this.Tree;

            this.Tree = new LessThanOrEqualsExpression(left, right);
        }

        public override void Visit(IsNullExpression expression)
        {
            expression.Property.Accept(this);

            // The property visits all produce property expressions, so the result can be passed
            // straight into the rebuilt null test.
            PropertyExpression property = this.Tree as PropertyExpression;

            this.Tree = new IsNullExpression(property);
        }

        public override void Visit(IsNotNullExpression expression)
        {
            expression.Property.Accept(this);

            PropertyExpression property = this.Tree as PropertyExpression;

            this.Tree = new IsNotNullExpression(property);
        }

        public override void Visit(KeywordExpression expression)
        {
            // A keyword without a property stays unqualified and is passed on with a null
            // property.
            PropertyExpression keywordProperty = null;
            if (expression.Property != null)
            {
                this.Visit(expression.Property);

                keywordProperty = this.Tree as PropertyExpression;
            }

            this.Visit(expression.Phrase);

            // The phrase visit must leave a ValueExpression<string> in Tree; the direct cast
            // throws if it leaves anything else.
            ValueExpression<string> phrase = (ValueExpression<string>)this.Tree;

            // The original keyword keeps its mode, while the synonym terms added below always use
            // KeywordMode.Normal.
            Expression keywordExpression = new KeywordExpression(keywordProperty, phrase.Value, expression.Mode);

            if (this.applySynonyms)
            {
                // Find returns the first set that contains the phrase, or null when no set
                // matches, in which case the keyword stays as it is.
                SynonymSet synonymSet = this.synonymSets.Find((s) => { return s.Contains(phrase.Value); });
                if (synonymSet != null)
                {
                    foreach (SynonymSetTerm term in synonymSet.Terms)
                    {
                        // The comparison ignores case, so the phrase itself is not added again.
                        // For example, phrase "car" with the set {Car, auto, vehicle} gives car |
                        // auto | vehicle.
                        if (term.Term.ToLower() != phrase.Value.ToLower())
                        {
                            keywordExpression |= new KeywordExpression(keywordProperty, term.Term, KeywordMode.Normal);
                        }
                    }
                }
            }

            this.Tree = keywordExpression;
        }

        public override void Visit(ContainsExpression expression)
        {
            PropertyExpression keywordProperty = null;
            if (expression.Property != null)
            {
                this.Visit(expression.Property);

                keywordProperty = this.Tree as PropertyExpression;
            }

            this.Visit(expression.Phrase);

            ValueExpression<string> phrase = (ValueExpression<string>)this.Tree;

            // Inflectional forms wrap the phrase in an inflectional value node. Synonym expansion
            // ORs in one contains test per synonym term. Any other form keeps the phrase
            // unchanged.
            if (expression.Forms == WordForms.Inflectional)
            {
                this.Tree = new ContainsExpression(keywordProperty, new InflectionalStringValueExpression(phrase.Value));
            }
            else if (expression.Forms == WordForms.SynonymExansion)
            {
                // The unexpanded contains test is written first, so the synonym terms below are
                // ORed onto it in Tree.
                this.Tree = new ContainsExpression(keywordProperty, phrase);

                if (this.applySynonyms)
                {
                    SynonymSet synonymSet = this.synonymSets.Find((s) => { return s.Contains(phrase.Value); });
                    if (synonymSet != null)
                    {
                        foreach (SynonymSetTerm term in synonymSet.Terms)
                        {
                            if (term.Term.ToLower() != phrase.Value.ToLower())
                            {
                                // Each synonym becomes a plain string value, even when the
                                // original phrase was a quoted or otherwise specialized value
                                // node.
                                this.Tree |= new ContainsExpression(keywordProperty, new StringValueExpression(term.Term));
                            }
                        }
                    }
                }
            }
            else
            {
                this.Tree = new ContainsExpression(keywordProperty, phrase);
            }
        }

        public override void Visit(ScopeExpression expression)
        {
            // scope translation based on: ObjectPropertyCollectionExtension.GetSharePointScopePredicateString
            StringPropertyExpression property = new StringPropertyExpression("scope");
            // The resolver turns the scope into the string that the full-text query compares
            // against the "scope" property.
            StringValueExpression value = new StringValueExpression(this.scopeResolver.Resolve(expression));
            this.Tree = new EqualsExpression(property, value);
        }

        public override void Visit(DefaultScopeExpression expression)
        {
            // The default scope produces the same scope equality test, with its value taken from
            // the same resolver.
            StringPropertyExpression property = new StringPropertyExpression("scope");
            StringValueExpression value = new StringValueExpression(this.scopeResolver.Resolve(expression));
            this.Tree = new EqualsExpression(property, value);
        }

        public override void Visit(QuotedStringValueExpression expression)
        {
            // The rebuilt node stays a quoted value rather than a plain string value, so later
            // stages can still tell the two apart.
            this.Tree = new QuotedStringValueExpression(expression.Value);
        }
    }
}
