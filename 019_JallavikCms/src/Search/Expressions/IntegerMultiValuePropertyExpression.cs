/*
 * Integer property expression for multi-valued fields that supports only Contains. IsNull and
 * IsNotNull throw NotSupportedException, and And and Or throw through PropertyExpression. Its
 * resolved Name comes lazily from Base, Category and ValueType, which the constructors set after
 * the base constructor has run.
 */
using System;
using System.Runtime.Serialization;

namespace Jallavik.Cms.Search.Expressions
{
    /// <summary>
    ///     Provides comparison expressions for integer type properties
    /// </summary>
    [DataContract]
    [Serializable]
    public class IntegerMultiValuePropertyExpression : PropertyExpression
    {
        #region Construction

        public IntegerMultiValuePropertyExpression(string name)
            : base(name)
        {
            Base = name;
            ValueType = PropertyType.Integer;
            Category = PropertyCategory.None;
        }

        internal IntegerMultiValuePropertyExpression(string name, PropertyCategory category,
            IPropertyNameResolver resolver)
            : base(resolver.Resolve(name, category, PropertyType.Integer))
        {
            // Replaces the resolved name that the base stored, so Base keeps the caller's name.
            // Name then resolves it later with this category and the integer type.
            Base = name;
            ValueType = PropertyType.Integer;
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
        public Expression Contains(long value)
        {
            return new ContainsExpression(this, value);
        }

        #endregion Javascript Compatible Methods

        #region PropertyExpression Methods

        /// <summary>
        /// Throws instead of building an IsNotNullExpression; IsNull below does the same.
        /// </summary>
        public override Expression IsNotNull()
        {
            throw new NotSupportedException("The 'IsNotNull' expression is not supported for MultiValue property expressions.");
        }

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
        ///     Format: numberMulti
        /// </remarks>
        public override void Accept(ExpressionVisitor visitor)
        {
            visitor.Visit(this);
        }

        #endregion Visitor
    }
}
