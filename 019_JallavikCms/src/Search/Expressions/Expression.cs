using System;
using System.Collections.Generic;
using System.Runtime.Serialization;

namespace Jallavik.Cms.Search.Expressions
{
    /// <summary>
    ///     Serves as a base class for all expression types and provides operators and methods used as
    ///     the general set of expression operations
    /// </summary>
    [DataContract]
    [Serializable]
    public abstract class Expression
    {
        #region Visitor

        /// <summary>
        ///     Accepts the specified visitor.
        /// </summary>
        /// <param name="visitor">The visitor.</param>
        public abstract void Accept(ExpressionVisitor visitor);

        #endregion Visitor

        #region Operators

        /// <summary>
        /// C# gives ^ lower precedence than comparison operators, so (p == 5) ^ 2.0 boosts the
        /// comparison as a whole, e.g. (name == "Test") ^ 2.0.
        /// </summary>
        public static Expression operator ^(Expression left, double right)
        {
            return left.Boost(right);
        }

        public static Expression operator |(Expression left, Expression right)
        {
            return left.Or(right);
        }

        public static Expression operator &(Expression left, Expression right)
        {
            return left.And(right);
        }

        /// <summary>
        /// The operand is wrapped as given, so applying ! twice nests two NotExpressions rather
        /// than cancelling out.
        /// </summary>
        public static Expression operator !(Expression expression)
        {
            return new NotExpression(expression);
        }

        #endregion Operators

        #region Methods

        /// <summary>
        ///     Creates a new boost expression bound to current instance
        /// </summary>
        /// <param name="value">
        ///     The boost value.
        /// </param>
        /// <returns>
        ///     The <see cref="BoostExpression" />.
        /// </returns>
        public virtual Expression Boost(double value)
        {
            return new BoostExpression(this, value);
        }

        /// <summary>
        /// Virtual so that subclasses can refuse joining; PropertyExpression overrides this to
        /// throw.
        /// </summary>
        public virtual Expression Or(Expression right)
        {
            return new OrExpression(this, right);
        }

        public virtual Expression And(Expression right)
        {
            return new AndExpression(this, right);
        }

        /// <summary>
        /// Folds terms left to right, so [a, b, c] becomes ((a OR b) OR c). Null terms after the
        /// first non-null are skipped, an empty sequence returns null, and a leading null is
        /// replaced by the next term.
        /// </summary>
        public static Expression Or(IEnumerable<Expression> terms)
        {
            Expression rExp = null;
            foreach (var expr in terms)
            {
                if (rExp == null)
                    rExp = expr;
                else if (expr != null)
                    rExp = new OrExpression(rExp, expr);
            }
            return rExp;
        }

        /// <summary>
        /// Same left fold as Or: [a, b, c] becomes ((a AND b) AND c); an empty sequence returns
        /// null and later null terms are skipped.
        /// </summary>
        public static Expression And(IEnumerable<Expression> terms)
        {
            Expression rExp = null;
            foreach (var expr in terms)
            {
                if (rExp == null)
                    rExp = expr;
                else if (expr != null)
                    rExp = new AndExpression(rExp, expr);
            }
            return rExp;
        }

        #endregion Methods
    }
}
