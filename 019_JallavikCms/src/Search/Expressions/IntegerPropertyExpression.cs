using System;
using System.Runtime.Serialization;

namespace Jallavik.Cms.Search.Expressions
{
    /// <summary>
    ///     Provides comparison expressions for integer type properties
    /// </summary>
    [DataContract]
    [Serializable]
    public class IntegerPropertyExpression : PropertyExpression
    {
        #region Construction

        /// <summary>
        /// The base constructor sets ValueType to None; the value is set here afterwards so that
        /// the lazily computed Name resolves as an integer.
        /// </summary>
        public IntegerPropertyExpression(string name)
            : base(name)
        {
            ValueType = PropertyType.Integer;
        }

        /// <summary>
        /// Takes an explicit resolver instead of the one from ObjectFactory; Category must be set
        /// before the first read of Name, because the resolved name is cached.
        /// </summary>
        internal IntegerPropertyExpression(string name, PropertyCategory category, IPropertyNameResolver resolver)
            : base(name, resolver)
        {
            ValueType = PropertyType.Integer;
            Category = category;
        }

        #endregion Construction

        #region Javascript Compatible Methods

        /// <summary>
        ///     Creates an equal to comparison expression
        /// </summary>
        /// <param name="value">
        ///     The value.
        /// </param>
        /// <returns>
        ///     The <see cref="EqualsExpression" />.
        /// </returns>
        public Expression EqualTo(long value)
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
        public Expression NotEqualTo(long value)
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
        public Expression GreaterThan(long value)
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
        public Expression GreaterThanOrEqualTo(long value)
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
        public Expression LessThan(long value)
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
        public Expression LessThanOrEqualTo(long value)
        {
            return new LessThanOrEqualsExpression(this, value);
        }

        /// <summary>
        ///     Creates an instance of an IntegerMultiValuePropertyExpression based on the current base
        ///     property
        /// </summary>
        /// <returns>Returns a new instance of IntegerMultiValuePropertyExpression instance.</returns>
        public IntegerMultiValuePropertyExpression AsMultiValue()
        {
            // Carries over the raw Base name and the Category, so the multi-value form resolves
            // from the same inputs under a different type.
            return CreateIntegerMultiValueProperty(Base, Category);
        }

        #endregion Javascript Compatible Methods

        #region Operators

        /// <summary>
        /// These operators build query expressions rather than returning bool, so == on this type
        /// never tests reference or value equality. Compare instances with Equals or
        /// ReferenceEquals.
        /// </summary>
        public static Expression operator ==(IntegerPropertyExpression property, long value)
        {
            return property.EqualTo(value);
        }

        public static Expression operator !=(IntegerPropertyExpression property, long value)
        {
            return property.NotEqualTo(value);
        }

        /// <summary>
        /// C# requires operators in pairs: &lt; with &gt;, &lt;= with &gt;=, == with !=. Removing
        /// one member of a pair breaks compilation.
        /// </summary>
        public static Expression operator <(IntegerPropertyExpression property, long value)
        {
            return property.LessThan(value);
        }

        public static Expression operator >(IntegerPropertyExpression property, long value)
        {
            return property.GreaterThan(value);
        }

        public static Expression operator <=(IntegerPropertyExpression property, long value)
        {
            return property.LessThanOrEqualTo(value);
        }

        public static Expression operator >=(IntegerPropertyExpression property, long value)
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
        ///     Format: number
        /// </remarks>
        public override void Accept(ExpressionVisitor visitor)
        {
            visitor.Visit(this);
        }

        #endregion Visitor
    }
}
