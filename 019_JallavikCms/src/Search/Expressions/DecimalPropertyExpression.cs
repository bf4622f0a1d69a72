using System;
using System.Runtime.Serialization;

namespace Jallavik.Cms.Search.Expressions
{
    /// <summary>
    /// Represents an expression that is a Decimal property. 
    /// </summary>
    [Serializable]
    [DataContract]
    public class DecimalPropertyExpression : PropertyExpression
    {
        /// <summary>
        /// Decimal properties carry double values, not System.Decimal; the value type is only the
        /// PropertyType tag.
        /// </summary>
        public DecimalPropertyExpression(string name)
            : base(name)
        {
            this.ValueType = PropertyType.Decimal;
        }

        internal DecimalPropertyExpression(string name, PropertyCategory category, IPropertyNameResolver resolver)
            : base(name, resolver)
        {
            this.ValueType = PropertyType.Decimal;
            this.Category = category;
        }

        /// <summary>
        /// Equalses the specified value.
        /// </summary>
        /// <param name="value">The value.</param>
        /// <returns>A search expression.</returns>
        public Expression EqualTo(double value)
        {
            // Equality is applied to a double, so values with fractions that cannot be stored
            // exactly may fail to match.
            return new EqualsExpression(this, value);
        }

        /// <summary>
        /// Equalses the specified value.
        /// </summary>
        /// <param name="value">The value.</param>
        /// <returns>A search expression.</returns>
        public Expression NotEqualTo(double value)
        {
            return new NotEqualsExpression(this, value);
        }

        /// <summary>
        /// Greaters the than.
        /// </summary>
        /// <param name="value">The value.</param>
        /// <returns>A search expression.</returns>
        public Expression GreaterThan(double value)
        {
            return new GreaterThanExpression(this, value);
        }

        /// <summary>
        /// Greaters the than or equal to.
        /// </summary>
        /// <param name="value">The value.</param>
        /// <returns>A search expression.</returns>
        public Expression GreaterThanOrEqualTo(double value)
        {
            return new GreaterThanOrEqualsExpression(this, value);
        }

        /// <summary>
        /// Less thans the specified value.
        /// </summary>
        /// <param name="value">The value.</param>
        /// <returns>A search expression.</returns>
        public Expression LessThan(double value)
        {
            return new LessThanExpression(this, value);
        }

        /// <summary>
        /// Less thans the or equal to.
        /// </summary>
        /// <param name="value">The value.</param>
        /// <returns>A search expression.</returns>
        public Expression LessThanOrEqualTo(double value)
        {
            return new LessThanOrEqualsExpression(this, value);
        }

        /// <summary>
        /// Bundles the property as a multi-value property.
        /// </summary>
        /// <returns>Bundled DecimalMultiValuePropertyExpression.</returns>
        public DecimalMultiValuePropertyExpression AsMultiValue()
        {
            // The multi-value copy is built from Base and Category, so the name is resolved again.
            return PropertyExpression.CreateDecimalMultiValueProperty(this.Base, this.Category);
        }

        /// <summary>
        /// These operators build query expressions rather than bools; comparing this type with null
        /// must use ReferenceEquals or a cast to object.
        /// </summary>
        public static Expression operator ==(DecimalPropertyExpression property, double value)
        {
            return property.EqualTo(value);
        }

        public static Expression operator !=(DecimalPropertyExpression property, double value)
        {
            return property.NotEqualTo(value);
        }

        /// <summary>
        /// The ordering operators map directly to the strict or inclusive comparison methods.
        /// </summary>
        public static Expression operator <(DecimalPropertyExpression property, double value)
        {
            return property.LessThan(value);
        }

        public static Expression operator >(DecimalPropertyExpression property, double value)
        {
            return property.GreaterThan(value);
        }

        public static Expression operator <=(DecimalPropertyExpression property, double value)
        {
            return property.LessThanOrEqualTo(value);
        }

        public static Expression operator >=(DecimalPropertyExpression property, double value)
        {
            return property.GreaterThanOrEqualTo(value);
        }

        /// <summary>
        /// Accepts the specified visitor.
        /// </summary>
        /// <param name="visitor">The visitor.</param>
        public override void Accept(ExpressionVisitor visitor)
        {
            visitor.Visit(this);
        }
    }
}
