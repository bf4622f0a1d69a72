using System;
using System.Runtime.Serialization;

namespace Jallavik.Cms.Search.Expressions
{
    /// <summary>
    ///     Represents expressions for 'is null' comparisons on a specified property
    /// </summary>
    [DataContract]
    [Serializable]
    public class IsNullExpression : Expression
    {
        #region Public Properties

        /// <summary>
        /// The property tested for null; a DataContract serializer includes it in the
        /// transfer.
        /// </summary>
        [DataMember]
        public PropertyExpression Property { get; set; }

        #endregion Public Properties

        /// <summary>
        /// The property is stored as given; a null argument is not rejected.
        /// </summary>
        public IsNullExpression(PropertyExpression property)
        {
            Property = property;
        }

        #region Visitor

        /// <summary>
        ///     Accepts the specified visitor.
        /// </summary>
        /// <param name="visitor">
        ///     The visitor.
        /// </param>
        /// <remarks>
        ///     Format: name IsNull
        /// </remarks>
        public override void Accept(ExpressionVisitor visitor)
        {
            visitor.Visit(this);
        }

        #endregion Visitor
    }
}
