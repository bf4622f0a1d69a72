using System;
using System.Runtime.Serialization;

namespace Jallavik.Cms.Search.Expressions
{
    /// <summary>
    ///     Provides comparison expressions for string type properties
    /// </summary>
    [DataContract]
    [Serializable]
    public class StringPropertyExpression : PropertyExpression
    {
        #region Construction

        /// <summary>
        /// ValueType must be set before the first read of Name, because the resolved name is
        /// cached.
        /// </summary>
        public StringPropertyExpression(string name)
            : base(name)
        {
            ValueType = PropertyType.Text;
        }

        internal StringPropertyExpression(string name, PropertyCategory category, IPropertyNameResolver resolver)
            : base(name, resolver)
        {
            ValueType = PropertyType.Text;
            Category = category;
        }

        #endregion Construction

        #region Javascript Compatible Methods

        /// <summary>
        ///     Creates a contains comparison expression
        /// </summary>
        /// <param name="phrase">
        ///     The value to match on a property value.
        /// </param>
        /// <returns>
        ///     The <see cref="ContainsExpression" />.
        /// </returns>
        public Expression Contains(string phrase)
        {
            return new ContainsExpression(this, phrase);
        }

        /// <summary>
        /// Creates a contains comparison expression that includes one or more WordForms.
        /// </summary>
        /// <param name="phrase">
        ///     The value to match on a property value.
        /// </param>
        /// <param name="wordForms">
        ///     The type of wordforms to include in the query, if any.
        /// </param>
        /// <returns>
        ///     The <see cref="ContainsExpression" />.
        /// </returns>
        public Expression Contains (string phrase, WordForms wordForms)
        {
            // Contains with word forms; the plain overload leaves the choice to
            // ContainsExpression.
            return new ContainsExpression (this, phrase, wordForms);
        }

        /// <summary>
        ///     Creates an equal to comparison expression
        /// </summary>
        /// <param name="value">
        ///     The value.
        /// </param>
        /// <returns>
        ///     The <see cref="EqualsExpression" />.
        /// </returns>
        public Expression EqualTo(string value)
        {
            return new EqualsExpression(this, value);
        }

        /// <summary>
        ///     Creates a not equal to comparison expression
        /// </summary>
        /// <param name="value">
        ///     The value.
        /// </param>
        /// <returns>
        ///     The <see cref="NotEqualsExpression" />.
        /// </returns>
        public Expression NotEqualTo(string value)
        {
            return new NotEqualsExpression(this, value);
        }

        /// <summary>
        ///     Creates a greater than comparison expression
        /// </summary>
        /// <param name="value">
        ///     The value.
        /// </param>
        /// <returns>
        ///     The <see cref="GreaterThanExpression" />.
        /// </returns>
        public Expression GreaterThan(string value)
        {
            return new GreaterThanExpression(this, value);
        }

        /// <summary>
        ///     Creates a greater than or equal to comparison expression
        /// </summary>
        /// <param name="value">
        ///     The value.
        /// </param>
        /// <returns>
        ///     The <see cref="GreaterThanOrEqualsExpression" />.
        /// </returns>
        public Expression GreaterThanOrEqualTo(string value)
        {
            return new GreaterThanOrEqualsExpression(this, value);
        }

        /// <summary>
        ///     Creates a less than comparison expression
        /// </summary>
        /// <param name="value">
        ///     The value.
        /// </param>
        /// <returns>
        ///     The <see cref="LessThanExpression" />.
        /// </returns>
        public Expression LessThan(string value)
        {
            return new LessThanExpression(this, value);
        }

        /// <summary>
        ///     Creates a less than or equal to comparison expression
        /// </summary>
        /// <param name="value">
        ///     The value.
        /// </param>
        /// <returns>
        ///     The <see cref="LessThanOrEqualsExpression" />.
        /// </returns>
        public Expression LessThanOrEqualTo(string value)
        {
            return new LessThanOrEqualsExpression(this, value);
        }

        /// <summary>
        ///     Creates an instance of an StringMultiValuePropertyExpression based on the current base
        ///     property
        /// </summary>
        /// <returns>Returns a new instance of StringMultiValuePropertyExpression instance.</returns>
        public StringMultiValuePropertyExpression AsMultiValue()
        {
            // Keeps Base and Category, so only the value type differs when resolving.
            return CreateStringMultiValueProperty(Base, Category);
        }

        #endregion Javascript Compatible Methods

        #region Operators

        /// <summary>
        /// Returns an Expression, not bool, so == on a StringPropertyExpression builds a query; use
        /// Equals or ReferenceEquals to compare instances. property == null calls EqualTo(null).
        /// </summary>
        public static Expression operator ==(StringPropertyExpression property, string value)
        {
            return property.EqualTo(value);
        }

        public static Expression operator !=(StringPropertyExpression property, string value)
        {
            return property.NotEqualTo(value);
        }

        public static Expression operator <(StringPropertyExpression property, string value)
        {
            return property.LessThan(value);
        }

        public static Expression operator >(StringPropertyExpression property, string value)
        {
            return property.GreaterThan(value);
        }

        public static Expression operator <=(StringPropertyExpression property, string value)
        {
            return property.LessThanOrEqualTo(value);
        }

        public static Expression operator >=(StringPropertyExpression property, string value)
        {
            return property.GreaterThanOrEqualTo(value);
        }

        #endregion Operators

        #region Visitor

        /// <summary>
        ///     Accepts the specified visitor.
        /// </summary>
        /// <param name="visitor">
        ///     The visitor.
        /// </param>
        /// <remarks>
        ///     Format: text
        /// </remarks>
        public override void Accept(ExpressionVisitor visitor)
        {
            visitor.Visit(this);
        }

        #endregion Visitor
    }
}
