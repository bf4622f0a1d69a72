/*
 * Base class for expressions with two operands. Left and Right are serialized data members with
 * internal setters; AndExpression and BoostExpression set them in their constructors. Subclasses
 * can call ValidateComparisonExpression to check a property-versus-value pair before storing it.
 */
using System;
using System.Runtime.Serialization;

namespace Jallavik.Cms.Search.Expressions
{
    /// <summary>
    /// Represents a search criterion.
    /// </summary>
    [Serializable]
    [DataContract]
    public abstract class BinaryExpression : Expression
    {
        [DataMember]
        public Expression Left { get; internal set; }

        [DataMember]
        public Expression Right { get; internal set; }

        protected void ValidateComparisonExpression(Expression left, Expression right)
        {
            if (!(left is PropertyExpression))
            {
                throw new System.InvalidOperationException("Parameter 'left' must be of type PropertyExpression.");
            }

            // Matching uses the exact type argument, so ValueExpression<int> or
            // ValueExpression<decimal> is rejected, while subclasses such as
            // DecimalValueExpression pass.
            if (!(right is ValueExpression<Int64>) &&
                !(right is ValueExpression<Boolean>) &&
                !(right is ValueExpression<double>) &&
                !(right is ValueExpression<string>) &&
                !(right is ValueExpression<System.DateTime>))
            {
                throw new System.InvalidOperationException("Parameter 'right' must be of type ValueExpression<T> where T is a primitive type supported by your search provider.");
            }
        }
    }
}
