using System;
using System.Runtime.Serialization;

namespace Jallavik.Cms.Search.Expressions
{
    /// <summary>
    /// Represents a multi-value property name.
    /// </summary>
    [Serializable]
    [DataContract]
    public class BooleanMultiValuePropertyExpression : PropertyExpression
    {
        /// <summary>
        /// With the public constructor the name is used unresolved and the category is None; Base
        /// keeps the name as the caller gave it.
        /// </summary>
        public BooleanMultiValuePropertyExpression(string name)
            : base(name)
        {
            this.Base = name;
            this.ValueType = PropertyType.Text;
            this.Category = PropertyCategory.None;
        }

        /// <summary>
        /// The internal constructor passes the name resolved by the resolver, for this category and
        /// Text, to the base, while Base keeps the unresolved name so the property can be rebuilt
        /// later.
        /// </summary>
        internal BooleanMultiValuePropertyExpression(String name, PropertyCategory category, IPropertyNameResolver resolver)
            : base(resolver.Resolve(name, category, PropertyType.Text))
        {
            this.Base = name;
            this.ValueType = PropertyType.Text;
            this.Category = category;
        }

        /// <summary>
        /// Tests a property value for containing a specified value.
        /// </summary>
        /// <param name="value">The value to be checked in the property collection.</param>
        /// <returns>A search expression.</returns>
        public Expression Contains(Boolean value)
        {
            // The ContainsExpression overload chosen here takes a
            // BooleanMultiValuePropertyExpression and wraps the value in a BooleanValueExpression.
            return new ContainsExpression(this, value);
        }

        /// <summary>
        /// Not supported for multi-value properties.
        /// </summary>
        /// <returns>A search expression.</returns>
        public override Expression IsNotNull()
        {
            // A multi-value property cannot be tested for null or not null; only Contains is meant
            // to be used.
            throw new NotSupportedException("The 'IsNotNull' expression is not supported for MultiValue property expressions.");
        }

        /// <summary>
        /// Not supported for multi-value properties.
        /// </summary>
        /// <returns>A search expression.</returns>
        public override Expression IsNull()
        {
            // The message names IsNotNull even though this is IsNull.
            throw new NotSupportedException("The 'IsNotNull' expression is not supported for MultiValue property expressions.");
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
