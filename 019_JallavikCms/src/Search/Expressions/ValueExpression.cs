using System;
using System.Runtime.Serialization;

namespace Jallavik.Cms.Search.Expressions
{
    /// <summary>
    ///     Extends expressions to constaint value checks e.g. property greater than value
    /// </summary>
    [DataContract]
    [Serializable]
    public abstract class ValueExpression<T> : Expression
    {
        #region Public Properties

        /// <summary>
        /// A DataMember, so the value crosses DataContract serialization together with the
        /// subclass.
        /// </summary>
        [DataMember]
        public T Value { get; set; }

        #endregion Public Properties
    }
}
