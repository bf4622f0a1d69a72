using System;
using System.Runtime.Serialization;

namespace Jallavik.Cms.Search.Expressions
{
    /// <summary>
    /// Represents a property that stores date values.
    /// </summary>
    [Serializable]
    [DataContract]
    public class DatePropertyExpression : PropertyExpression
    {
        /// <summary>
        /// The public constructor does not resolve the name; the internal one below passes a
        /// resolver to the base.
        /// </summary>
        public DatePropertyExpression(string name)
            : base(name)
        {
            this.ValueType = PropertyType.DateTime;
        }

        internal DatePropertyExpression(string name, PropertyCategory category, IPropertyNameResolver resolver)
            : base(name, resolver)
        {
            this.ValueType = PropertyType.DateTime;
            this.Category = category;
        }

        /// <summary>
        /// Equalses the specified value.
        /// </summary>
        /// <param name="value">The value.</param>
        /// <returns>A search expression.</returns>
        public Expression EqualTo(DateTime value)
        {
            // The comparison methods pass the DateTime straight to the expression constructors; no
            // time zone or kind is changed here.
            return new EqualsExpression(this, value);
        }

        /// <summary>
        /// Equalses the specified value.
        /// </summary>
        /// <param name="value">The value.</param>
        /// <returns>A search expression.</returns>
        public Expression NotEqualTo(DateTime value)
        {
            return new NotEqualsExpression(this, value);
        }

        /// <summary>
        /// Greaters the than.
        /// </summary>
        /// <param name="value">The value.</param>
        /// <returns>A search expression.</returns>
        public Expression GreaterThan(DateTime value)
        {
            return new GreaterThanExpression(this, value);
        }

        /// <summary>
        /// Greaters the than or equal to.
        /// </summary>
        /// <param name="value">The value.</param>
        /// <returns>A search expression.</returns>
        public Expression GreaterThanOrEqualTo(DateTime value)
        {
            return new GreaterThanOrEqualsExpression(this, value);
        }

        /// <summary>
        /// Less thans the specified value.
        /// </summary>
        /// <param name="value">The value.</param>
        /// <returns>A search expression.</returns>
        public Expression LessThan(DateTime value)
        {
            return new LessThanExpression(this, value);
        }

        /// <summary>
        /// Less thans the or equal to.
        /// </summary>
        /// <param name="value">The value.</param>
        /// <returns>A search expression.</returns>
        public Expression LessThanOrEqualTo(DateTime value)
        {
            return new LessThanOrEqualsExpression(this, value);
        }

        /// <summary>
        /// Bundles the property as a multi-value property.
        /// </summary>
        /// <returns>Bundled DateMultiValuePropertyExpression.</returns>
        public DateMultiValuePropertyExpression AsMultiValue()
        {
            // The multi-value copy is built from Base and Category, so the name is resolved again
            // rather than reused.
            return PropertyExpression.CreateDateMultiValueProperty(this.Base, this.Category);
        }

        /// <summary>
        /// These operators return query expressions rather than bools, so `prop &gt; date` builds a
        /// node; comparing this type with null must use ReferenceEquals or a cast to object.
        /// </summary>
        public static Expression operator ==(DatePropertyExpression property, DateTime value)
        {
            return property.EqualTo(value);
        }

        public static Expression operator !=(DatePropertyExpression property, DateTime value)
        {
            return property.NotEqualTo(value);
        }

        /// <summary>
        /// The ordering operators map directly to the strict or inclusive comparison methods.
        /// </summary>
        public static Expression operator <(DatePropertyExpression property, DateTime value)
        {
            return property.LessThan(value);
        }

        public static Expression operator >(DatePropertyExpression property, DateTime value)
        {
            return property.GreaterThan(value);
        }

        public static Expression operator <=(DatePropertyExpression property, DateTime value)
        {
            return property.LessThanOrEqualTo(value);
        }

        public static Expression operator >=(DatePropertyExpression property, DateTime value)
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
