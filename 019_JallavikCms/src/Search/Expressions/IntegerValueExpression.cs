using System;
using System.Runtime.Serialization;

namespace Jallavik.Cms.Search.Expressions
{
    /// <summary>
    ///     Represents integer value expressions for composite expressions e.g. (number >= 1000)
    /// </summary>
    [DataContract]
    [Serializable]
    public class IntegerValueExpression : ValueExpression<long>
    {
        #region Construction

        /// <summary>
        /// The long is stored as is; no range check is done.
        /// </summary>
        public IntegerValueExpression(long value)
        {
            Value = value;
        }

        #endregion Construction

        #region Visitor

        /// <summary>
        ///     Accepts the specified visitor.
        /// </summary>
        /// <param name="visitor">
        ///     The visitor.
        /// </param>
        /// <remarks>
        ///     Format: number
        /// </remarks>
        public override void Accept(ExpressionVisitor visitor)
        {
            visitor.Visit(this);
        }

        #endregion Visitor
    }
}
