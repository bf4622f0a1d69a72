/*
 * Turns the parse tree built from a query into an Expression tree by recursing on each node's
 * Value. Stmt and StmtP nodes join their parts with Or, OrStmt and OrStmtP nodes join theirs with
 * And, and ImplicitAnd decides which of the two kinds combines terms written side by side. AndStmt
 * nodes become single terms: a sign-prefixed term, a property comparison whose value type is
 * guessed from its text, a phrase or a keyword. A null result means the node adds no condition,
 * and parents check for null before combining.
 */
using System;
using System.Linq;
using System.Text.RegularExpressions;
using Jallavik.Cms.Search.Expressions;

namespace Jallavik.Cms.Search.Query
{
    public class QueryTranslator : ITranslator
    {
        /// <summary>
        /// Set once in the constructor; the default of true makes side-by-side terms combine with
        /// And.
        /// </summary>
        public bool ImplicitAnd { get; private set; }

        public QueryTranslator(bool implicitAnd = true)
        {
            ImplicitAnd = implicitAnd;
        }

        public Expression Translate(ParseTree parseTree)
        {
            Expression predicate = null;

            switch (parseTree.Value)
            {
                case "Stmt":
                    predicate = Translate(parseTree.Children[0]);

                    // The tail child counts as empty when it has exactly one child with an empty
                    // Value. Only a non-empty tail is translated and Or-ed on, and when the first
                    // term is null the tail is not translated at all and the whole node stays
                    // null.
                    if (predicate != null && (parseTree.Children[1].Children.Count != 1 || parseTree.Children[1].Children[0].Value != string.Empty))
                    {
                        var secondTerm = Translate(parseTree.Children[1]);
                        if (secondTerm != null)
                        {
                            predicate = predicate.Or(secondTerm);
                        }
                    }

                    break;
                case "StmtP":
                    // With three children, the first child is not translated; the middle one is
                    // the term and the last one is the rest of the chain.
                    if (parseTree.Children.Count == 3)
                    {
                        predicate = Translate(parseTree.Children[1]);
                        if (predicate != null && (parseTree.Children[2].Children.Count != 1 || parseTree.Children[2].Children[0].Value != string.Empty))
                        {
                            var secondTerm = Translate(parseTree.Children[2]);
                            if (secondTerm != null)
                            {
                                predicate = predicate.Or(secondTerm);
                            }
                        }

                        break;
                    }

                    // Two children are terms placed side by side; they are Or-ed only when
                    // ImplicitAnd is false, otherwise this node yields null.
                    if (ImplicitAnd == false && parseTree.Children.Count == 2)
                    {
                        predicate = Translate(parseTree.Children[0]);
                        if (predicate != null && (parseTree.Children[1].Children.Count != 1 || parseTree.Children[1].Children[0].Value != string.Empty))
                        {
                            var secondTerm = Translate(parseTree.Children[1]);
                            if (secondTerm != null)
                            {
                                predicate = predicate.Or(secondTerm);
                            }
                        }

                        break;
                    }

                    predicate = null;
                    break;
                case "OrStmt":
                    {
                        // Same shape as Stmt, but the parts are joined with And.
                        predicate = Translate(parseTree.Children[0]);
                        if (predicate != null && (parseTree.Children[1].Children.Count != 1 || parseTree.Children[1].Children[0].Value != string.Empty))
                        {
                            var secondTerm = Translate(parseTree.Children[1]);
                            if (secondTerm != null)
                            {
                                predicate = predicate.And(secondTerm);
                            }
                        }

                        break;
                    }

                case "OrStmtP":
                    if (parseTree.Children.Count == 3)
                    {
                        predicate = Translate(parseTree.Children[1]);
                        if (predicate != null && (parseTree.Children[2].Children.Count != 1 || parseTree.Children[2].Children[0].Value != string.Empty))
                        {
                            var secondTerm = Translate(parseTree.Children[2]);
                            if (secondTerm != null)
                            {
                                predicate = predicate.And(secondTerm);
                            }
                        }

                        break;
                    }

                    // Mirrors the StmtP case: side-by-side terms are And-ed only when ImplicitAnd
                    // is true, so for either setting exactly one of the two node kinds combines
                    // them.
                    if (ImplicitAnd && parseTree.Children.Count == 2)
                    {
                        predicate = Translate(parseTree.Children[0]);
                        if (predicate != null && (parseTree.Children[1].Children.Count != 1 || parseTree.Children[1].Children[0].Value != string.Empty))
                        {
                            var secondTerm = Translate(parseTree.Children[1]);
                            if (secondTerm != null)
                            {
                                predicate = predicate.And(secondTerm);
                            }
                        }

                        break;
                    }

                    predicate = null;
                    break;
                case "AndStmt":
                    // With three children, only the middle one is translated, so the outer two add
                    // nothing to the expression.
                    if (parseTree.Children.Count == 3)
                    {
                        predicate = Translate(parseTree.Children[1]);
                        break;
                    }

                    if (parseTree.Children.Count == 2)
                    {
                        // A leading + keeps the term unchanged, while a leading - wraps it in a
                        // NotExpression.
                        if (parseTree.Children[0].Value == "+")
                        {
                            predicate = Translate(parseTree.Children[1]);
                            break;
                        }

                        if (parseTree.Children[0].Value == "-")
                        {
                            predicate = new NotExpression(Translate(parseTree.Children[1]));
                            break;
                        }

                        // A second child with two parts is a comparison: the property name is in
                        // Children[0], and the operator and value text sit below Children[1]. The
                        // value type is tried in the order integer, decimal, date, boolean, then
                        // string.
                        if (parseTree.Children[1].Children.Count == 2)
                        {
                            long val;
                            double decimalVal;

                            // Text with a leading zero is kept out of the integer branch unless it
                            // is exactly 0, so 007 is not turned into 7. For example, 42 gives an
                            // integer property compared with 42. An operator that is not listed
                            // leaves predicate null.
                            if ((parseTree.Children[1].Children[1].Value.StartsWith("0") == false || parseTree.Children[1].Children[1].Value == "0") && long.TryParse(parseTree.Children[1].Children[1].Value, out val))
                            {
                                switch (parseTree.Children[1].Children[0].Value)
                                {
                                    case ":":
                                    case "=":
                                        predicate = new EqualsExpression(PropertyExpression.CreateIntegerProperty(parseTree.Children[0].Value), val);
                                        break;
                                    case "<":
                                        predicate = new LessThanExpression(PropertyExpression.CreateIntegerProperty(parseTree.Children[0].Value), val);
                                        break;
                                    case ">":
                                        predicate = new GreaterThanExpression(PropertyExpression.CreateIntegerProperty(parseTree.Children[0].Value), val);
                                        break;
                                    case "<=":
                                        predicate = new LessThanOrEqualsExpression(PropertyExpression.CreateIntegerProperty(parseTree.Children[0].Value), val);
                                        break;
                                    case ">=":
                                        predicate = new GreaterThanOrEqualsExpression(PropertyExpression.CreateIntegerProperty(parseTree.Children[0].Value), val);
                                        break;
                                }
                            }
                            else if ((parseTree.Children[1].Children[1].Value.StartsWith("0") == false || parseTree.Children[1].Children[1].Value.StartsWith("0.")) && double.TryParse(parseTree.Children[1].Children[1].Value, out decimalVal))
                            {
                                // Reached when the integer parse fails. A value such as 0.5, or a
                                // whole number too large for long such as 99999999999999999999,
                                // becomes a decimal property.
                                switch (parseTree.Children[1].Children[0].Value)
                                {
                                    case ":":
                                    case "=":
                                        predicate = new EqualsExpression(PropertyExpression.CreateDecimalProperty(parseTree.Children[0].Value), decimalVal);
                                        break;
                                    case "<":
                                        predicate = new LessThanExpression(PropertyExpression.CreateDecimalProperty(parseTree.Children[0].Value), decimalVal);
                                        break;
                                    case ">":
                                        predicate = new GreaterThanExpression(PropertyExpression.CreateDecimalProperty(parseTree.Children[0].Value), decimalVal);
                                        break;
                                    case "<=":
                                        predicate = new LessThanOrEqualsExpression(PropertyExpression.CreateDecimalProperty(parseTree.Children[0].Value), decimalVal);
                                        break;
                                    case ">=":
                                        predicate = new GreaterThanOrEqualsExpression(PropertyExpression.CreateDecimalProperty(parseTree.Children[0].Value), decimalVal);
                                        break;
                                }
                            }
                            else
                            {
                                // Leading-zero text other than 0 or 0.x, such as 007, lands here
                                // along with any non-numeric text.
                                DateTime dateVal;
                                bool boolVal;
                                // The value must match one of the IsDateFormat shapes and also
                                // parse with DateTime.TryParse before it is treated as a date.
                                if (IsDateFormat(parseTree.Children[1].Children[1].Value) && DateTime.TryParse(parseTree.Children[1].Children[1].Value, out dateVal))
                                {
                                    switch (parseTree.Children[1].Children[0].Value)
                                    {
                                        case ":":
                                        case "=":
                                            predicate = new EqualsExpression(PropertyExpression.CreateDateProperty(parseTree.Children[0].Value), dateVal);
                                            break;
                                        case "<":
                                            predicate = new LessThanExpression(PropertyExpression.CreateDateProperty(parseTree.Children[0].Value), dateVal);
                                            break;
                                        case ">":
                                            predicate = new GreaterThanExpression(PropertyExpression.CreateDateProperty(parseTree.Children[0].Value), dateVal);
                                            break;
                                        case "<=":
                                            predicate = new LessThanOrEqualsExpression(PropertyExpression.CreateDateProperty(parseTree.Children[0].Value), dateVal);
                                            break;
                                        case ">=":
                                            predicate = new GreaterThanOrEqualsExpression(PropertyExpression.CreateDateProperty(parseTree.Children[0].Value), dateVal);
                                            break;
                                    }
                                }
                                else if ((parseTree.Children[1].Children[1].Value.StartsWith("0") == false) && bool.TryParse(parseTree.Children[1].Children[1].Value, out boolVal))
                                {
                                    // Booleans support only equality; with <, > or the other
                                    // comparisons the predicate stays null.
                                    switch (parseTree.Children[1].Children[0].Value)
                                    {
                                        case "=":
                                        case ":":
                                            predicate = new EqualsExpression(PropertyExpression.CreateBooleanProperty(parseTree.Children[0].Value), boolVal);
                                            break;
                                    }
                                }
                                else
                                {
                                    // Any remaining text is a string. ':' gives a phrase
                                    // ContainsExpression on the property and '=' gives an exact
                                    // EqualsExpression; any other operator leaves null.
                                    switch (parseTree.Children[1].Children[0].Value)
                                    {
                                        case ":":
                                            predicate = new ContainsExpression(PropertyExpression.CreateStringProperty(parseTree.Children[0].Value), parseTree.Children[1].Children[1].Value, WordForms.Phrase);
                                            break;
                                        case "=":
                                            predicate = new EqualsExpression(PropertyExpression.CreateStringProperty(parseTree.Children[0].Value), parseTree.Children[1].Children[1].Value);
                                            break;
                                    }
                                }
                            }

                            break;
                        }

                        // A value containing a space becomes a phrase search with no property; a
                        // single word becomes an included keyword.
                        if (parseTree.Children[0].Value.Contains(' '))
                        {
                            predicate = new ContainsExpression(null, parseTree.Children[0].Value, WordForms.Phrase);
                            break;
                        }
                        else
                        {
                            predicate = new KeywordExpression(parseTree.Children[0].Value, KeywordMode.Include);
                            break;
                        }
                    }

                    // Any other child count yields no condition.
                    predicate = null;
                    break;
                case "BoostStmt":
                    // The second child holds the boost factor. double.Parse throws FormatException
                    // when that text is not a number, and the exception propagates out of
                    // Translate.
                    double boost = double.Parse(parseTree.Children[1].Value);
                    predicate = new BoostExpression(Translate(parseTree.Children[0]), boost);
                    break;
                // PropStmt produces no expression on its own, so predicate stays null.
                case "PropStmt":
                    break;
                default:
                    // Any other node value is treated as a leaf term and becomes an included
                    // keyword with that text.
                    predicate = new KeywordExpression(parseTree.Value, KeywordMode.Include);
                    break;
            }

            return predicate;
        }

        /// <summary>
        /// Determines if the string input matches a date format
        /// </summary>
        /// <param name="value">The potential date input</param>
        private bool IsDateFormat(string value)
        {
            // Both patterns use a named backreference, so the same delimiter (/, - or .) must
            // appear twice: 1-2-34 matches but 1-2/34 does not. The first pattern puts the two- or
            // four-digit year last and the second puts it first.
            string[] expressions = {    @"^(\d{1,2})(?<delimiter>/|-|\.)(\d{1,2})(\k<delimiter>)((?:\d{4}|\d{2}))$",       // mm/dd/yyyy - mm/dd/yy - m/d/yyyy - m/d/yy
                                      @"^(?:\d{4}|\d{2})(?<delimiter>/|-|\.)(\d{1,2})(\k<delimiter>)(\d{1,2})$" };     // yyyy/mm/dd - yy/mm/dd - yyyy/m/d - yy/m/d
            foreach(string e in expressions)
            {
                // A new Regex object is built for each pattern on every call.
                Regex regex = new Regex(e);
                if (regex.IsMatch(value))
                {
                    return true;
                }
            }
            return false;
        }
    }


}
