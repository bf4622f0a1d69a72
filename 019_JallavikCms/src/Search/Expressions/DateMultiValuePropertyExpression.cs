using System;
using System.Runtime.Serialization;

namespace Jallavik.Cms.Search.Expressions
{
    /// <summary>
    /// Represents a multi-value property name.
    /// </summary>
    [Serializable]
    [DataContract]
    public class DateMultiValuePropertyExpression : PropertyExpression
    {
        /// <summary>
        /// Base keeps the unresolved name so the multi-value property can be rebuilt from it.
        /// </summary>
        public DateMultiValuePropertyExpression(string name)
            : base(name)
        {
            this.Base = name;
            this.ValueType = PropertyType.DateTime;
            this.Category = PropertyCategory.None;
        }

        /// <summary>
        /// The resolver maps name and category to the stored name for DateTime; Base keeps the
        /// original name.
        /// </summary>
        internal DateMultiValuePropertyExpression(String name, PropertyCategory category, IPropertyNameResolver resolver)
            : base(resolver.Resolve(name, category, PropertyType.DateTime))
        {
            this.Base = name;
            this.ValueType = PropertyType.DateTime;
            this.Category = category;
        }

        /// <summary>
        /// Tests a property value for containing a specified value.
        /// </summary>
        /// <param name="value">The value to be checked in the property collection.</param>
        /// <returns>A search expression.</returns>
        public Expression Contains(DateTime value)
        {
            // This chooses the ContainsExpression overload that takes a
            // DateMultiValuePropertyExpression and wraps the value in a DateValueExpression.
            return new ContainsExpression(this, value);
        }

        /// <summary>
        /// Not supported for multi-value properties.
        /// </summary>
        /// <returns>A search expression.</returns>
        public override Expression IsNotNull()
        {
            // Null checks are not supported for multi-value properties; only Contains is meant to
            // be used.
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
