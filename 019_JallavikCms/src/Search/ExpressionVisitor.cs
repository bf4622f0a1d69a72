using System;
using Jallavik.Cms.Search.Expressions;

namespace Jallavik.Cms.Search
{
    /// <summary>
    /// Represents a visitor that can be used to implement
    /// operations against an expression hierarchy.
    /// </summary>
    [Serializable]
    public abstract class ExpressionVisitor
    {
        #region - Visitors -

        /// <summary>
        /// Visits an <see cref="Expression"/> with the specified operation.
        /// </summary>
        /// <param name="expression">
        /// The expression to operate against.
        /// </param>
        public abstract void Visit(Expression expression);

        /// <summary>
        /// Visits a <see cref="BoostExpression"/> with the specified operation.
        /// </summary>
        /// <param name="expression">
        /// The expression to operate against.
        /// </param>
        public virtual void Visit(BoostExpression expression)
        {
            // Every typed Visit overload throws by default, so a provider supports only the
            // expression kinds it overrides, and any other kind fails loudly instead of being
            // skipped.
            throw new NotSupportedException("The 'BoostExpression' is not supported by this provider.");
        }

        /// <summary>
        /// Visits a <see cref="AndExpression"/> with the specified operation.
        /// </summary>
        /// <param name="expression">
        /// The expression to operate against.
        /// </param>
        public virtual void Visit(AndExpression expression)
        {
            // A provider that overrides OrExpression but not AndExpression would reject any
            // criteria that contain an AND.
            throw new NotSupportedException("The 'AndExpression' is not supported by this provider.");
        }

        /// <summary>
        /// Visits a <see cref="OrExpression"/> with the specified operation.
        /// </summary>
        /// <param name="expression">
        /// The expression to operate against.
        /// </param>
        public virtual void Visit(OrExpression expression)
        {
            throw new NotSupportedException("The 'OrExpression' is not supported by this provider.");
        }

        /// <summary>
        /// Visits a <see cref="PropertyExpression"/> with the specified operation.
        /// </summary>
        /// <param name="expression">
        /// The expression to operate against.
        /// </param>
        public virtual void Visit(PropertyExpression expression)
        {
            // Overload choice is made at compile time from the static type. A node typed as
            // PropertyExpression comes here even when it is a subtype, unless the node itself
            // dispatches.
            throw new NotSupportedException("The 'PropertyExpression' is not supported by this provider.");
        }

        /// <summary>
        /// Visits a <see cref="StringPropertyExpression"/> with the specified operation.
        /// </summary>
        /// <param name="expression">
        /// The expression to operate against.
        /// </param>
        public virtual void Visit(StringPropertyExpression expression)
        {
            // Each typed property expression has its own overload. Supporting PropertyExpression
            // does not cover this type when it is dispatched directly.
            throw new NotSupportedException("The 'StringPropertyExpression' is not supported by this provider.");
        }

        /// <summary>
        /// Visits a <see cref="IntegerPropertyExpression"/> with the specified operation.
        /// </summary>
        /// <param name="expression">
        /// The expression to operate against.
        /// </param>
        public virtual void Visit(IntegerPropertyExpression expression)
        {
            throw new NotSupportedException("The 'IntegerPropertyExpression' is not supported by this provider.");
        }

        /// <summary>
        /// Visits a <see cref="DecimalPropertyExpression"/> with the specified operation.
        /// </summary>
        /// <param name="expression">
        /// The expression to operate against.
        /// </param>
        public virtual void Visit(DecimalPropertyExpression expression)
        {
            throw new NotSupportedException("The 'DecimalPropertyExpression' is not supported by this provider.");
        }

        /// <summary>
        /// Visits a <see cref="BooleanPropertyExpression"/> with the specified operation.
        /// </summary>
        /// <param name="expression">
        /// The expression to operate against.
        /// </param>
        public virtual void Visit(BooleanPropertyExpression expression)
        {
            throw new NotSupportedException("The 'BooleanPropertyExpression' is not supported by this provider.");
        }

        /// <summary>
        /// Visits a <see cref="DatePropertyExpression"/> with the specified operation.
        /// </summary>
        /// <param name="expression">
        /// The expression to operate against.
        /// </param>
        public virtual void Visit(DatePropertyExpression expression)
        {
            throw new NotSupportedException("The 'DatePropertyExpression' is not supported by this provider.");
        }

        /// <summary>
        /// Visits a <see cref="IntegerValueExpression"/> with the specified operation.
        /// </summary>
        /// <param name="expression">
        /// The expression to operate against.
        /// </param>
        public virtual void Visit(IntegerValueExpression expression)
        {
            throw new NotSupportedException("The 'IntegerValueExpression' is not supported by this provider.");
        }

        /// <summary>
        /// Visits a <see cref="StringValueExpression"/> with the specified operation.
        /// </summary>
        /// <param name="expression">
        /// The expression to operate against.
        /// </param>
        public virtual void Visit(StringValueExpression expression)
        {
            // Quoted strings have a separate overload below, so supporting plain strings does not
            // make quoted ones work.
            throw new NotSupportedException("The 'StringValueExpression' is not supported by this provider.");
        }

        /// <summary>
        /// Visits a <see cref="QuotedStringValueExpression"/> with the specified operation.
        /// </summary>
        /// <param name="expression">
        /// The expression to operate against.
        /// </param>
        public virtual void Visit(QuotedStringValueExpression expression)
        {
            throw new NotSupportedException("The 'QuotedStringValueExpression' is not supported by this provider.");
        }

        /// <summary>
        /// Visits a <see cref="DecimalValueExpression"/> with the specified operation.
        /// </summary>
        /// <param name="expression">
        /// The expression to operate against.
        /// </param>
        public virtual void Visit(DecimalValueExpression expression)
        {
            throw new NotSupportedException("The 'DecimalValueExpression' is not supported by this provider.");
        }

        /// <summary>
        /// Visits a <see cref="BooleanValueExpression"/> with the specified operation.
        /// </summary>
        /// <param name="expression">
        /// The expression to operate against.
        /// </param>
        public virtual void Visit(BooleanValueExpression expression)
        {
            throw new NotSupportedException("The 'BooleanValueExpression' is not supported by this provider.");
        }

        /// <summary>
        /// Visits a <see cref="DateValueExpression"/> with the specified operation.
        /// </summary>
        /// <param name="expression">
        /// The expression to operate against.
        /// </param>
        public virtual void Visit(DateValueExpression expression)
        {
            throw new NotSupportedException("The 'DateValueExpression' is not supported by this provider.");
        }

        /// <summary>
        /// Visits a <see cref="EqualsExpression"/> with the specified operation.
        /// </summary>
        /// <param name="expression">
        /// The expression to operate against.
        /// </param>
        public virtual void Visit(EqualsExpression expression)
        {
            // The comparison operators each throw on their own. A provider must override each one
            // it accepts, for example both LessThan and LessThanOrEquals.
            throw new NotSupportedException("The 'EqualsExpression' is not supported by this provider.");
        }

        /// <summary>
        /// Visits a <see cref="NotEqualsExpression"/> with the specified operation.
        /// </summary>
        /// <param name="expression">
        /// The expression to operate against.
        /// </param>
        public virtual void Visit(NotEqualsExpression expression)
        {
            throw new NotSupportedException("The 'NotEqualsExpression' is not supported by this provider.");
        }

        /// <summary>
        /// Visits a <see cref="LessThanExpression"/> with the specified operation.
        /// </summary>
        /// <param name="expression">
        /// The expression to operate against.
        /// </param>
        public virtual void Visit(LessThanExpression expression)
        {
            throw new NotSupportedException("The 'LessThanExpression' is not supported by this provider.");
        }

        /// <summary>
        /// Visits a <see cref="GreaterThanExpression"/> with the specified operation.
        /// </summary>
        /// <param name="expression">
        /// The expression to operate against.
        /// </param>
        public virtual void Visit(GreaterThanExpression expression)
        {
            throw new NotSupportedException("The 'GreaterThanExpression' is not supported by this provider.");
        }

        /// <summary>
        /// Visits a <see cref="NotExpression"/> with the specified operation.
        /// </summary>
        /// <param name="expression">
        /// The expression to operate against.
        /// </param>
        public virtual void Visit(NotExpression expression)
        {
            // Negation has its own overload. Supporting NotEquals does not cover NotExpression,
            // and the reverse is also true.
            throw new NotSupportedException("The 'NotExpression' is not supported by this provider.");
        }

        /// <summary>
        /// Visits a <see cref="GreaterThanOrEqualsExpression"/> with the specified operation.
        /// </summary>
        /// <param name="expression">
        /// The expression to operate against.
        /// </param>
        public virtual void Visit(GreaterThanOrEqualsExpression expression)
        {
            throw new NotSupportedException("The 'GreaterThanOrEqualsExpression' is not supported by this provider.");
        }

        /// <summary>
        /// Visits a <see cref="LessThanOrEqualsExpression"/> with the specified operation.
        /// </summary>
        /// <param name="expression">
        /// The expression to operate against.
        /// </param>
        public virtual void Visit(LessThanOrEqualsExpression expression)
        {
            throw new NotSupportedException("The 'LessThanOrEqualsExpression' is not supported by this provider.");
        }

        /// <summary>
        /// Visits a <see cref="IsNullExpression"/> with the specified operation.
        /// </summary>
        /// <param name="expression">
        /// The expression to operate against.
        /// </param>
        public virtual void Visit(IsNullExpression expression)
        {
            // The null tests are separate overloads from equality, so comparing with null is not
            // sent to EqualsExpression.
            throw new NotSupportedException("The 'IsNullExpression' is not supported by this provider.");
        }

        /// <summary>
        /// Visits a <see cref="IsNotNullExpression"/> with the specified operation.
        /// </summary>
        /// <param name="expression">
        /// The expression to operate against.
        /// </param>
        public virtual void Visit(IsNotNullExpression expression)
        {
            throw new NotSupportedException("The 'IsNotNullExpression' is not supported by this provider.");
        }

        /// <summary>
        /// Visits a <see cref="KeywordExpression"/> with the specified operation.
        /// </summary>
        /// <param name="expression">
        /// The expression to operate against.
        /// </param>
        public virtual void Visit(KeywordExpression expression)
        {
            throw new NotSupportedException("The 'KeywordExpression' is not supported by this provider.");
        }

        /// <summary>
        /// Visits a <see cref="ContainsExpression"/> with the specified operation.
        /// </summary>
        /// <param name="expression">
        /// The expression to operate against.
        /// </param>
        public virtual void Visit(ContainsExpression expression)
        {
            throw new NotSupportedException("The 'ContainsExpression' is not supported by this provider.");
        }

        /// <summary>
        /// Visits a <see cref="ScopeExpression"/> with the specified operation.
        /// </summary>
        /// <param name="expression">
        /// The expression to operate against.
        /// </param>
        public virtual void Visit(ScopeExpression expression)
        {
            // Scope and default scope are separate overloads, and each must be overridden on its
            // own.
            throw new NotSupportedException("The 'ScopeExpression' is not supported by this provider.");
        }


        /// <summary>
        /// Visits a <see cref="DefaultScopeExpression"/> with the specified operation.
        /// </summary>
        /// <param name="expression">
        /// The expression to operate against.
        /// </param>
        public virtual void Visit(DefaultScopeExpression expression)
        {
            throw new NotSupportedException("The 'DefaultScopeExpression' is not supported by this provider.");
        }

        /// <summary>
        /// Visits a <see cref="BooleanMultiValuePropertyExpression"/> with the specified operation.
        /// </summary>
        /// <param name="expression">
        /// The expression to operate against.
        /// </param>
        public virtual void Visit(BooleanMultiValuePropertyExpression expression)
        {
            // Multi-value property expressions need their own overrides, even when the
            // single-value form of the same type is supported.
            throw new NotSupportedException("The 'BooleanMultiValuePropertyExpression' is not supported by this provider.");
        }

        /// <summary>
        /// Visits a <see cref="DateMultiValuePropertyExpression"/> with the specified operation.
        /// </summary>
        /// <param name="expression">
        /// The expression to operate against.
        /// </param>
        public virtual void Visit(DateMultiValuePropertyExpression expression)
        {
            throw new NotSupportedException("The 'DateMultiValuePropertyExpression' is not supported by this provider.");
        }

        /// <summary>
        /// Visits a <see cref="DecimalMultiValuePropertyExpression"/> with the specified operation.
        /// </summary>
        /// <param name="expression">
        /// The expression to operate against.
        /// </param>
        public virtual void Visit(DecimalMultiValuePropertyExpression expression)
        {
            throw new NotSupportedException("The 'DecimalMultiValuePropertyExpression' is not supported by this provider.");
        }

        /// <summary>
        /// Visits a <see cref="IntegerMultiValuePropertyExpression"/> with the specified operation.
        /// </summary>
        /// <param name="expression">
        /// The expression to operate against.
        /// </param>
        public virtual void Visit(IntegerMultiValuePropertyExpression expression)
        {
            throw new NotSupportedException("The 'IntegerMultiValuePropertyExpression' is not supported by this provider.");
        }

        /// <summary>
        /// Visits a <see cref="StringMultiValuePropertyExpression"/> with the specified operation.
        /// </summary>
        /// <param name="expression">
        /// The expression to operate against.
        /// </param>
        public virtual void Visit(StringMultiValuePropertyExpression expression)
        {
            throw new NotSupportedException("The 'StringMultiValuePropertyExpression' is not supported by this provider.");
        }

        #endregion
    }
}
