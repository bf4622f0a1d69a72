namespace Jallavik.Cms.Search
{
    using System;
    using System.Collections.Generic;

    using Jallavik.Cms.Search.Expressions;

    /// <summary>
    /// Builds the results set.
    /// </summary>
    public class SharePointSearchResultBuilder : Jallavik.Cms.Search.SearchResultBuilder
    {

        /// <summary>
        /// Returns the raw value of the given property.
        /// </summary>
        /// <param name="property">Name of the property to read.</param>
        /// <returns>
        /// Property value.
        /// </returns>
        public override object GetValue(string property) 
        {
            // Returns the raw cell, which may be DBNull. No conversion is applied.
            return this.row[property];
        }

        /// <summary>
        /// Gets the value.
        /// </summary>
        /// <param name="property">The property.</param>
        /// <returns>A boolean representation of the value of the given property.</returns>
        public override bool GetValue(BooleanPropertyExpression property)
        {
            // A missing, non-numeric or non-positive value reads as false. Only an integer greater
            // than zero is true. Example: "1" and "7" give true, while "0", "-1" and "true" give
            // false.
            int value = 0;

            if (!this.IsNull(property))
            {
                // TryParse leaves value at 0 when the text is not an integer, so a non-numeric
                // value such as "true" is read as false.
                int.TryParse(this.row[property.Name].ToString(), out value);
            }

            return (value > 0);
        }

        /// <summary>
        /// Gets the value.
        /// </summary>
        /// <param name="property">The property.</param>
        /// <returns>An enumeration of booleans representing the value(s) of the given property.</returns>
        public override IEnumerable<bool> GetValue(BooleanMultiValuePropertyExpression property)
        {
            throw new NotSupportedException("This search provider does not support multi-value properties.");
        }

        /// <summary>
        /// Gets the value.
        /// </summary>
        /// <param name="property">The property.</param>
        /// <returns>A 64 bit signed integer representation of the value of the given property.</returns>
        public override System.Int64 GetValue( IntegerPropertyExpression property )
        {
            // DBNull reads as 0, so a missing number cannot be told apart from a stored zero.
            return (this.row[property.Name] is DBNull) ? 0 : Convert.ToInt64(this.row[property.Name]);
        }

        /// <summary>
        /// Gets the value.
        /// </summary>
        /// <param name="property">The property.</param>
        /// <returns>An enumeration of ints representing the value(s) of the given property.</returns>
        public override IEnumerable<Int64> GetValue(IntegerMultiValuePropertyExpression property)
        {
            throw new NotSupportedException("This search provider does not support multi-value properties.");
        }

        /// <summary>
        /// Gets the value.
        /// </summary>
        /// <param name="property">The property.</param>
        /// <returns>A double representation of the value of the given property.</returns>
        public override double GetValue(DecimalPropertyExpression property)
        {
            // DBNull reads as 0, so a missing number cannot be told apart from a stored zero.
            return (this.row[property.Name] is DBNull) ? 0 : Convert.ToDouble(this.row[property.Name]);
        }

        /// <summary>
        /// Gets the value.
        /// </summary>
        /// <param name="property">The property.</param>
        /// <returns>An enumeration of doubles representing the value(s) of the given property.</returns>
        public override IEnumerable<double> GetValue(DecimalMultiValuePropertyExpression property)
        {
            throw new NotSupportedException("This search provider does not support multi-value properties.");
        }

        /// <summary>
        /// Gets the value.
        /// </summary>
        /// <param name="property">The property.</param>
        /// <returns>A System.DateTime representation of the value of the given property.</returns>
        public override System.DateTime GetValue(DatePropertyExpression property)
        {
            // The column holds a Windows file time: 100-nanosecond ticks since 1601-01-01 UTC.
            // FromFileTime converts it to local time. Example: 0 becomes 1601-01-01 00:00 UTC
            // shifted to the local zone. A negative value throws ArgumentOutOfRangeException.
            if (!(this.row[property.Name] is DBNull))
            {
                long sharePointTime = Convert.ToInt64(this.row[property.Name]);
                return System.DateTime.FromFileTime(sharePointTime);
            }
            // DBNull maps to DateTime.MinValue, so callers must treat MinValue as "no date".
            return System.DateTime.MinValue;
        }

        /// <summary>
        /// Gets the value.
        /// </summary>
        /// <param name="property">The property.</param>
        /// <returns>An enumeration of System.DateTimes representing the value(s) of the given property.</returns>
        public override IEnumerable<DateTime> GetValue(DateMultiValuePropertyExpression property)
        {
            throw new NotSupportedException("This search provider does not support multi-value properties.");
        }

        /// <summary>
        /// Gets the value.
        /// </summary>
        /// <param name="property">The property.</param>
        /// <returns>A string representation of the value of the given property.</returns>
        public override string GetValue(StringPropertyExpression property)
        {
            // DBNull maps to String.Empty, never null.
            return (this.row[property.Name] is DBNull) ? String.Empty : Convert.ToString(this.row[property.Name]);
        }

        /// <summary>
        /// Gets the value.
        /// </summary>
        /// <param name="property">The property.</param>
        /// <returns>An enumeration of strings representing the value(s) of the given property.</returns>
        public override IEnumerable<string> GetValue(StringMultiValuePropertyExpression property)
        {
            // Every multi-value getter and setter throws NotSupportedException. Only single-value
            // properties can be read from this provider's rows.
            throw new NotSupportedException("This search provider does not support multi-value properties.");
        }

        /// <summary>
        /// Sets the value to the given property.
        /// </summary>
        /// <param name="property">The property.</param>
        /// <param name="value">The value to set as that of the given property.</param>
        public override void SetValue(BooleanMultiValuePropertyExpression property, IEnumerable<bool> value)
        {
            throw new NotSupportedException("This search provider does not support multi-value properties.");
        }

        /// <summary>
        /// Sets the value to the given property.
        /// </summary>
        /// <param name="property">The property.</param>
        /// <param name="value">The value to set as that of the given property.</param>
        public override void SetValue(DateMultiValuePropertyExpression property, IEnumerable<DateTime> value)
        {
            throw new NotSupportedException("This search provider does not support multi-value properties.");
        }

        /// <summary>
        /// Sets the value to the given property.
        /// </summary>
        /// <param name="property">The property.</param>
        /// <param name="value">The value to set as that of the given property.</param>
        public override void SetValue(DecimalMultiValuePropertyExpression property, IEnumerable<double> value)
        {
            throw new NotSupportedException("This search provider does not support multi-value properties.");
        }

        /// <summary>
        /// Sets the value to the given property.
        /// </summary>
        /// <param name="property">The property.</param>
        /// <param name="value">The value to set as that of the given property.</param>
        public override void SetValue(IntegerMultiValuePropertyExpression property, IEnumerable<Int64> value)
        {
            throw new NotSupportedException("This search provider does not support multi-value properties.");
        }

        /// <summary>
        /// Sets the value to the given property.
        /// </summary>
        /// <param name="property">The property.</param>
        /// <param name="value">The value to set as that of the given property.</param>
        public override void SetValue(StringMultiValuePropertyExpression property, IEnumerable<string> value)
        {
            throw new NotSupportedException("This search provider does not support multi-value properties.");
        }
    }
}
