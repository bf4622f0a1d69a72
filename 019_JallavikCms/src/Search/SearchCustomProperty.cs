namespace Jallavik.Cms.Search
{
    using Jallavik.Cms.Search.Expressions;

    /// <summary>
    /// EMF property expressions for the content search index.
    /// </summary>
    public static class SearchCustomProperty
    {
        /// <summary>
        /// Gets a property expression for the string value according to name.
        /// </summary>
        /// <param name="name">The name of the property.</param>
        /// <returns>Returns a StringPropertyExpression.</returns>
        public static StringPropertyExpression GetStringProperty(string name)
        {
            // Each call builds a new expression, unlike the cached Core properties in
            // SearchContentProperty. The name passes through unchanged and is tagged with the
            // Custom category.
            return PropertyExpression.CreateStringProperty(name, PropertyCategory.Custom);
        }

        /// <summary>
        /// Gets a property expression for the string value according to name.
        /// </summary>
        /// <param name="name">The name of the property.</param>
        /// <returns>Returns a IntegerPropertyExpression.</returns>
        public static IntegerPropertyExpression GetIntegerProperty(string name)
        {
            // Integer counterpart of GetStringProperty. The type only decides how values compare;
            // the Custom category is the same.
            return PropertyExpression.CreateIntegerProperty(name, PropertyCategory.Custom);
        }

        /// <summary>
        /// Gets a property expression for the string value according to name.
        /// </summary>
        /// <param name="name">The name of the property.</param>
        /// <returns>Returns a DecimalPropertyExpression.</returns>
        public static DecimalPropertyExpression GetDecimalProperty(string name)
        {
            return PropertyExpression.CreateDecimalProperty(name, PropertyCategory.Custom);
        }

        /// <summary>
        /// Gets a property expression for the string value according to name.
        /// </summary>
        /// <param name="name">The name of the property.</param>
        /// <returns>Returns a DatePropertyExpression.</returns>
        public static DatePropertyExpression GetDateProperty(string name)
        {
            // Date custom property. Date values are compared as dates, not as strings.
            return PropertyExpression.CreateDateProperty(name, PropertyCategory.Custom);
        }

        /// <summary>
        /// Gets a property expression for the string value according to name.
        /// </summary>
        /// <param name="name">The name of the property.</param>
        /// <returns>Returns a BooleanPropertyExpression.</returns>
        public static BooleanPropertyExpression GetBooleanProperty(string name)
        {
            return PropertyExpression.CreateBooleanProperty(name, PropertyCategory.Custom);
        }
    }
}
