namespace Jallavik.Cms.Search
{
    using System;
    using System.Data;
    using System.Collections.Generic;
    using Jallavik.Cms.Search.Expressions;

    /// <summary>
    /// Reads and writes typed property values on one search result row.
    /// </summary>
    public interface ISearchResultBuilder
    {
        /// <summary>
        /// Starts an empty row and returns its property map.
        /// </summary>
        IDictionary<string, object> Initialize();

        /// <summary>
        /// Starts a row from an existing name/value map.
        /// </summary>
        IDictionary<string, object> Initialize(IDictionary<string, object> row);

        /// <summary>
        /// Starts a row from the columns of a DataRow.
        /// </summary>
        IDictionary<string, object> Initialize(DataRow row);

        /// <summary>
        /// True when the row contains the named property, even if its value is null.
        /// </summary>
        bool HasProperty(string property);

        /// <summary>
        /// True when the row contains the given property.
        /// </summary>
        bool HasProperty(PropertyExpression property);

        /// <summary>
        /// Determines whether a given property does not have a value.
        /// </summary>
        /// <param name="property">
        /// The name of the property to search for.
        /// </param>
        /// <returns>
        /// true of the property does not have a value; otherwise, false.
        /// </returns>
        bool IsNull(string property);

        /// <summary>
        /// Determines whether a given property does not have a value.
        /// </summary>
        /// <param name="property">
        /// The property to search for.
        /// </param>
        /// <returns>
        /// true of the property does not have a value; otherwise, false.
        /// </returns>
        bool IsNull(PropertyExpression property);

        /// <summary>
        /// True when the named property holds several values instead of one.
        /// </summary>
        bool IsMultiValue(string property);

        /// <summary>
        /// True when the given property holds several values.
        /// </summary>
        bool IsMultiValue(PropertyExpression property);

        /// <summary>
        /// Returns the raw value of the property, without conversion.
        /// </summary>
        object GetValue(string propertyName);

        /// <summary>
        /// The typed GetValue overloads return the value converted to the expression's type;
        /// multi-value overloads return all values.
        /// </summary>
        bool GetValue(BooleanPropertyExpression property);

        IEnumerable<bool> GetValue(BooleanMultiValuePropertyExpression property);

        long GetValue(IntegerPropertyExpression property);

        IEnumerable<long> GetValue(IntegerMultiValuePropertyExpression property);

        double GetValue(DecimalPropertyExpression property);

        IEnumerable<double> GetValue(DecimalMultiValuePropertyExpression property);

        DateTime GetValue(DatePropertyExpression property);

        IEnumerable<DateTime> GetValue(DateMultiValuePropertyExpression property);

        string GetValue(StringPropertyExpression property);

        IEnumerable<string> GetValue(StringMultiValuePropertyExpression property);

        /// <summary>
        /// Sets the raw value of a property; the typed overloads below set values of the
        /// expression's type.
        /// </summary>
        void SetValue(string property, object value);

        void SetValue(BooleanPropertyExpression property, bool value);

        void SetValue(BooleanMultiValuePropertyExpression property, IEnumerable<bool> value);

        void SetValue(IntegerPropertyExpression property, long value);

        void SetValue(IntegerMultiValuePropertyExpression property, IEnumerable<long> value);

        void SetValue(DecimalPropertyExpression property, double value);

        void SetValue(DecimalMultiValuePropertyExpression property, IEnumerable<double> value);

        void SetValue(DatePropertyExpression property, DateTime value);

        void SetValue(DateMultiValuePropertyExpression property, IEnumerable<DateTime> value);

        void SetValue(StringPropertyExpression property, string value);

        void SetValue(StringMultiValuePropertyExpression property, IEnumerable<string> value);

        /// <summary>
        /// Gets the number of property name/value pairs represented by this search result data
        /// row.
        /// </summary>
        int PropertyCount { get; }
    }
}
