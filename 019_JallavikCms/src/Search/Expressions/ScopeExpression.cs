using System;
using System.Collections.Generic;
using System.Runtime.Serialization;

namespace Jallavik.Cms.Search.Expressions
{
    /// <summary>
    ///     Represents expression for a search scope e.g. FL0001
    /// </summary>
    [DataContract]
    [Serializable]
    public class ScopeExpression : StringValueExpression
    {
        #region Construction

        public ScopeExpression(string name)
            : base(name)
        {
        }

        #endregion Construction

        /// <summary>
        /// Lets a single scope be passed where a List&lt;ScopeExpression&gt; is expected; each
        /// conversion allocates a new list.
        /// </summary>
        public static implicit operator List<ScopeExpression>(ScopeExpression scopeExpression)
        {
            return new List<ScopeExpression> {scopeExpression};
        }

        [DataMember]
        public static ScopeExpression Default
        {
            // Returns a new instance on each read, so two reads are never the same reference.
            get { return new DefaultScopeExpression(); }
        }

        #region Visitor

        /// <summary>
        ///     Accepts the specified visitor.
        /// </summary>
        /// <param name="visitor">
        ///     The visitor.
        /// </param>
        /// <remarks>
        ///     Format: searchScope
        /// </remarks>
        public override void Accept(ExpressionVisitor visitor)
        {
            visitor.Visit(this);
        }

        #endregion Visitor
    }
}
