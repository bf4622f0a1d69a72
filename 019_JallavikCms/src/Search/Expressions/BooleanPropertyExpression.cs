using System;
using System.Runtime.Serialization;

namespace Jallavik.Cms.Search.Expressions
{
    /// <summary>
    /// Represents a property that stores Boolean values.
    /// </summary>
    [Serializable]
    [DataContract]
    public class BooleanPropertyExpression : PropertyExpression
    {
        public BooleanPropertyExpression(string name)
            : base(name)
        {
            // The public constructor leaves Category at whatever the base sets, which the EqualTo
            // shortcut below depends on.
            this.ValueType = PropertyType.Boolean;
        }

        internal BooleanPropertyExpression(String name, PropertyCategory category, IPropertyNameResolver resolver)
            : base(name, resolver)
        {
            this.ValueType = PropertyType.Boolean;
            this.Category = category;
        }

        /// <summary>
        /// Equalses the specified value.
        /// </summary>
        /// <param name="value">if set to <c>true</c> [value].</param>
        /// <returns>A search expression.</returns>
        public Expression EqualTo(Boolean value)
        {
            // A None-category property compared with false becomes "not equal to true", so items
            // that have no value for the property also match, not only those stored as false.
            if (this.Category == PropertyCategory.None && !value)
            {
                return new NotEqualsExpression(this, true);
            }
            else
            {
                return new EqualsExpression(this, value);
            }
        }

        public Expression NotEqualTo(Boolean value)
        {
            return new NotEqualsExpression(this, value);
        }

        /// <summary>
        /// Bundles the property as a multi-value property.
        /// </summary>
        /// <returns>Bundled BooleanMultiValuePropertyExpression.</returns>
        public BooleanMultiValuePropertyExpression AsMultiValue()
        {
            // The multi-value copy is built from Base and Category, not from the resolved name.
            return PropertyExpression.CreateBooleanMultiValueProperty(this.Base, this.Category);
        }

        /// <summary>
        /// The == and != operators return expressions rather than bools, so `prop == true` builds a
        /// query node; comparing this type with null must go through ReferenceEquals or a cast to
        /// object.
        /// </summary>
        public static Expression operator ==(BooleanPropertyExpression property, Boolean value)
        {
            return property.EqualTo(value);
        }

        public static Expression operator !=(BooleanPropertyExpression property, Boolean value)
        {
            return property.NotEqualTo(value);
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
