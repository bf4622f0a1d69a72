using Jallavik.Cms.Search.Expressions;

namespace Jallavik.Cms.Search
{
    /// <summary>
    /// Contains strongly-typed properties a user can 
    /// use when adding query expressions using the fluent
    /// api.
    /// 
    /// For example: FilterExpression.Property("ContentId").EqualTo(0);
    /// </summary>
    public static class SearchMetadataProperty
    {
        #region "Getters for expressions"
        /// <summary>
        /// returns a string property expression for the specific metadata field.
        /// </summary>
        /// <param name="name">The field storage name.  This is typically the metadatalabel.replace(" ", "") of the field.</param>
        /// <returns>An expression that can be supplied to ExpressionOperators on the query.</returns>
        public static StringPropertyExpression GetStringProperty(string name)
        {
            // Not cached: every call builds a fresh expression in the Metadata category. The name
            // is passed through unchecked, so it must already be the storage form, for example
            // "Release Date" becomes "ReleaseDate".
            return PropertyExpression.CreateStringProperty(name, PropertyCategory.Metadata);
        }

        /// <summary>
        /// returns an integer property expression for the specific metadata field.
        /// </summary>
        /// <param name="name">The field storage name.  This is typically the metadatalabel.replace(" ", "") of the field.</param>
        /// <returns>An expression that can be supplied to ExpressionOperators on the query.</returns>
        public static IntegerPropertyExpression GetIntegerProperty(string name)
        {
            // Integer metadata fields only. Asking for a field under the wrong type gives an
            // expression whose comparisons may not match the indexed values.
            return PropertyExpression.CreateIntegerProperty(name, PropertyCategory.Metadata);
        }
        

        /// <summary>
        /// returns an decimal property expression for the specific metadata field.
        /// </summary>
        /// <param name="name">The field storage name.  This is typically the metadatalabel.replace(" ", "") of the field.</param>
        /// <returns>An expression that can be supplied to ExpressionOperators on the query.</returns>
        public static DecimalPropertyExpression GetDecimalProperty(string name)
        {
            // Same pass-through as the other getters: no caching and no validation of name.
            return PropertyExpression.CreateDecimalProperty(name, PropertyCategory.Metadata);
        }

        /// <summary>
        /// returns a datetime property expression for the specific metadata field.
        /// </summary>
        /// <param name="name">The field storage name.  This is typically the metadatalabel.replace(" ", "") of the field.</param>
        /// <returns>An expression that can be supplied to ExpressionOperators on the query.</returns>
        public static DatePropertyExpression GetDateProperty(string name)
        {
            // Returns a fresh date expression in the Metadata category on every call.
            return PropertyExpression.CreateDateProperty(name, PropertyCategory.Metadata);
        }

        /// <summary>
        /// returns a boolean property expression for the specific metadata field.
        /// </summary>
        /// <param name="name">The field storage name.  This is typically the metadatalabel.replace(" ", "") of the field.</param>
        /// <returns>An expression that can be supplied to ExpressionOperators on the query.</returns>
        public static BooleanPropertyExpression GetBooleanProperty(string name)
        {
            // Boolean metadata expression. Null or empty names are passed on unchanged to the
            // factory.
            return PropertyExpression.CreateBooleanProperty(name, PropertyCategory.Metadata);
        }

        #endregion
    
    }
}
