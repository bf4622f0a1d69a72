/*
 * Text property expression for multi-valued fields whose only comparison is Contains with a
 * string. Null tests throw NotSupportedException here, and And and Or throw through
 * PropertyExpression. Name is resolved lazily from Base, Category and the Text value type, all of
 * which are set after the base constructor runs.
 */
using System;
using System.Runtime.Serialization;

namespace Jallavik.Cms.Search.Expressions
{
    /// <summary>
    ///     Provides comparison expressions for string type properties
    /// </summary>
    [DataContract]
    [Serializable]
    public class StringMultiValuePropertyExpression : PropertyExpression
    {
        #region Construction
        public StringMultiValuePropertyExpression(string name)
            : base(name)
        {
            Base = name;
            ValueType = PropertyType.Text;
            Category = PropertyCategory.None;
        }

        internal StringMultiValuePropertyExpression(string name, PropertyCategory category, IPropertyNameResolver resolver)
            : base(resolver.Resolve(name, category, PropertyType.Text))
        {
            // Restores the unresolved name over the resolved one the base stored, so Name resolves
            // it once, with this category and Text.
            Base = name;
            ValueType = PropertyType.Text;
            Category = category;
        }

        #endregion Construction

        #region Javascript Compatible Methods

        /// <summary>
        ///     Creates a contains comparison expression
        /// </summary>
        /// <param name="value">
        ///     The value.
        /// </param>
        /// <returns>
        ///     The <see cref="ContainsExpression" />.
        /// </returns>
        public Expression Contains (string value)
        {
            return new ContainsExpression (this, value);
        }

        #endregion Javascript Compatible Methods

        #region PropertyExpression Methods

        public override Expression IsNotNull()
        {
            throw new NotSupportedException("The 'IsNotNull' expression is not supported for MultiValue property expressions.");
        }

        /// <summary>
        /// Throws rather than returning an IsNullExpression, like IsNotNull above.
        /// </summary>
        public override Expression IsNull()
        {
            throw new NotSupportedException("The 'IsNull' expression is not supported for MultiValue property expressions.");
        }

        #endregion PropertyExpression Methods

        #region Visitor

        /// <summary>
        ///     Accepts the specified visitor.
        /// </summary>
        /// <param name="visitor">
        ///     The visitor.
        /// </param>
        /// <remarks>
        ///     Format: textMulti
        /// </remarks>
        public override void Accept (ExpressionVisitor visitor)
        {
            visitor.Visit (this);
        }

        #endregion Visitor
    }
}
