namespace Jallavik.Cms.Search.Solr
{
    using System;
    using System.Collections.Generic;
    using System.Linq;

    using Jallavik.Cms.Instrumentation;
    using Jallavik.Cms.Search.Exceptions;
    using Jallavik.Cms.Search.Expressions;

    /// <summary>
    /// An implementation of SearchResultBuilder that is capable of working with Solr
    /// search results.
    /// </summary>
    public class SolrSearchResultBuilder : SearchResultBuilder
    {
        /// <summary>
        /// Gets the value of a custom field using an untyped property name.
        /// </summary>
        /// <param name="propertyName">The dynamic name of the property.</param>
        /// <returns>
        /// The value of the field from the search results.
        /// </returns>
        public override object GetValue(string propertyName)
        {
            // Chooses the typed overload from the runtime type of the stored value, so a caller
            // needs no type knowledge. Unsupported types and missing values both yield null.
            object result;

            // The row is indexed repeatedly; every branch reads the same entry.
            if (this.row[propertyName] == null || this.row[propertyName] is DBNull)
            {
                result = null;
            }
            else if (this.row[propertyName] is string)
            {
                // String is tested before IEnumerable<string>, because a string is itself
                // enumerable (of char). Reordering would not misroute it, but it keeps scalar
                // cases first.
                result = this.GetValue(PropertyExpression.CreateStringProperty(propertyName));
            }
            else if (this.row[propertyName] is IEnumerable<string>)
            {
                result = this.GetValue(new StringMultiValuePropertyExpression(propertyName));
            }
            else if (this.row[propertyName] is long)
            {
                result = this.GetValue(PropertyExpression.CreateIntegerProperty(propertyName));
            }
            else if (this.row[propertyName] is IEnumerable<long>)
            {
                result = this.GetValue(new IntegerMultiValuePropertyExpression(propertyName));
            }
            else if (this.row[propertyName] is double)
            {
                result = this.GetValue(PropertyExpression.CreateDecimalProperty(propertyName));
            }
            else if (this.row[propertyName] is IEnumerable<double>)
            {
                result = this.GetValue(new DecimalMultiValuePropertyExpression(propertyName));
            }
            else if (this.row[propertyName] is DateTime)
            {
                result = this.GetValue(PropertyExpression.CreateDateProperty(propertyName));
            }
            else if (this.row[propertyName] is IEnumerable<DateTime>)
            {
                result = this.GetValue(new DateMultiValuePropertyExpression(propertyName));
            }
            else if (this.row[propertyName] is bool)
            {
                result = this.GetValue(PropertyExpression.CreateBooleanProperty(propertyName));
            }
            else if (this.row[propertyName] is IEnumerable<bool>)
            {
                result = this.GetValue(new BooleanMultiValuePropertyExpression(propertyName));
            }
            else
            {
                result = null;
            }

            return result;
        }

        /// <summary>
        /// Gets the value of a custom field of type Boolean.
        /// </summary>
        /// <param name="property">The property expression.</param>
        /// <returns>The value of the field from the search results.</returns>
        public override bool GetValue(BooleanPropertyExpression property)
        {
            // Missing, null and unparseable values all yield false. A collection value yields its
            // first element, and an empty collection also yields false.
            bool result = false;

            object propertyValue = this.row[property.Name];

            if (propertyValue != null && !(propertyValue is DBNull))
            {
                // Parses the text form first, so a value stored as the string "True" is accepted
                // as well as a real bool.
                if (!bool.TryParse(this.row[property.Name].ToString(), out result))
                {
                    IEnumerable<bool> values = this.row[property.Name] as IEnumerable<bool>;

                    if (values != null && values.Count() > 0)
                    {
                        Log.WriteInfo(string.Format("The property '{0}' was accessed using a single-value property expression but it contains a collection as a value. The first entry in that collection was returned. Consider using the multi-value form of this property expression (see: BooleanPropertyExpression.AsMultiValue()) to avoid an unintentional loss of data.", property.Name));

                        result = values.First();
                    }
                }
            }

            return result;
        }

        /// <summary>
        /// Gets the value of a multi-value custom field of type Boolean.
        /// </summary>
        /// <param name="property">The property expression.</param>
        /// <returns>
        /// The value of the field from the search results.
        /// </returns>
        public override IEnumerable<bool> GetValue(BooleanMultiValuePropertyExpression property)
        {
            IEnumerable<bool> result;

            object fieldValue = this.row[property.Name];

            if (fieldValue == null || fieldValue is DBNull)
            {
                result = new List<bool>();
            }
            else if (this.row[property.Name] is IEnumerable<bool>)
            {
                result = (IEnumerable<bool>)this.row[property.Name];
            }
            else
            {
                throw new InvalidResultFieldException(string.Format("The value associated with property '{0}' is not of type 'IEnumerable<bool>'. If this property represents a traditional single-value field, please use the corresponding PropertyExpression to access its value.", property.Name));
            }

            return result;
        }

        /// <summary>
        /// Gets the value of a custom field of type Integer.
        /// </summary>
        /// <param name="property">The property expression.</param>
        /// <returns>The value of the field from the search results.</returns>
        public override long GetValue(IntegerPropertyExpression property)
        {
            // Same pattern as the Boolean form: the default is 0, text such as "42" parses, and a
            // collection contributes its first element. A double such as 4.5 fails to parse and so
            // returns 0.
            long result = 0;

            object propertyValue = this.row[property.Name];

            if (propertyValue != null && !(propertyValue is DBNull))
            {
                if (!long.TryParse(this.row[property.Name].ToString(), out result))
                {
                    IEnumerable<long> values = this.row[property.Name] as IEnumerable<long>;

                    if (values != null && values.Count() > 0)
                    {
                        Log.WriteInfo(string.Format("The property '{0}' was accessed using a single-value property expression but it contains a collection as a value. The first entry in that collection was returned. Consider using the multi-value form of this property expression (see: IntegerPropertyExpression.AsMultiValue()) to avoid an unintentional loss of data.", property.Name));

                        result = values.First();
                    }
                }
            }

            return result;
        }

        /// <summary>
        /// Gets the value of a multi-value custom field of type Integer.
        /// </summary>
        /// <param name="property">The property expression.</param>
        /// <returns>
        /// The value of the field from the search results.
        /// </returns>
        public override IEnumerable<long> GetValue(IntegerMultiValuePropertyExpression property)
        {
            IEnumerable<long> result;

            object fieldValue = this.row[property.Name];

            if (fieldValue == null || fieldValue is DBNull)
            {
                result = new List<long>();
            }
            else if (this.row[property.Name] is IEnumerable<long>)
            {
                result = (IEnumerable<long>)this.row[property.Name];
            }
            else
            {
                throw new InvalidResultFieldException(string.Format("The value associated with property '{0}' is not of type 'IEnumerable<long>'. If this property represents a traditional single-value field, please use the corresponding PropertyExpression to access its value.", property.Name));
            }

            return result;
        }

        /// <summary>
        /// Gets the value of a custom field of type Decimal.
        /// </summary>
        /// <param name="property">The property expression.</param>
        /// <returns>The value of the field from the search results.</returns>
        public override double GetValue(DecimalPropertyExpression property)
        {
            double result = 0;

            object propertyValue = this.row[property.Name];

            if (propertyValue != null && !(propertyValue is DBNull))
            {
                // double.TryParse uses the current culture, so "1.5" can fail to parse on a
                // culture whose decimal separator is a comma and then return 0.
                if (!double.TryParse(this.row[property.Name].ToString(), out result))
                {
                    IEnumerable<double> values = this.row[property.Name] as IEnumerable<double>;

                    if (values != null && values.Count() > 0)
                    {
                        Log.WriteInfo(string.Format("The property '{0}' was accessed using a single-value property expression but it contains a collection as a value. The first entry in that collection was returned. Consider using the multi-value form of this property expression (see: DecimalPropertyExpression.AsMultiValue()) to avoid an unintentional loss of data.", property.Name));

                        result = values.First();
                    }
                }
            }

            return result;
        }

        /// <summary>
        /// Gets the value of a multi-value custom field of type Decimal.
        /// </summary>
        /// <param name="property">The property expression.</param>
        /// <returns>
        /// The value of the field from the search results.
        /// </returns>
        public override IEnumerable<double> GetValue(DecimalMultiValuePropertyExpression property)
        {
            IEnumerable<double> result;

            object fieldValue = this.row[property.Name];

            if (fieldValue == null || fieldValue is DBNull)
            {
                result = new List<double>();
            }
            else if (this.row[property.Name] is IEnumerable<double>)
            {
                result = (IEnumerable<double>)this.row[property.Name];
            }
            else
            {
                throw new InvalidResultFieldException(string.Format("The value associated with property '{0}' is not of type 'IEnumerable<double>'. If this property represents a traditional single-value field, please use the corresponding PropertyExpression to access its value.", property.Name));
            }

            return result;
        }

        /// <summary>
        /// Gets the value of a custom field of type Date.
        /// </summary>
        /// <param name="property">The property expression.</param>
        /// <returns>The value of the field from the search results.</returns>
        public override DateTime GetValue(DatePropertyExpression property)
        {
            // MinValue marks a missing or unparseable date. TryParse goes through ToString, so the
            // result depends on the current culture's date format.
            DateTime result = DateTime.MinValue;

            object propertyValue = this.row[property.Name];

            if (propertyValue != null && !(propertyValue is DBNull))
            {
                if (DateTime.TryParse(this.row[property.Name].ToString(), out result))
                {
                    // ToLocalTime returns its input unchanged; the calls only mark where a
                    // conversion would be applied.
                    result = ToLocalTime(result);
                }
                else
                {
                    IEnumerable<DateTime> values = this.row[property.Name] as IEnumerable<DateTime>;

                    if (values != null && values.Count() > 0)
                    {
                        Log.WriteInfo(string.Format("The property '{0}' was accessed using a single-value property expression but it contains a collection as a value. The first entry in that collection was returned. Consider using the multi-value form of this property expression (see: DatePropertyExpression.AsMultiValue()) to avoid an unintentional loss of data.", property.Name));

                        result = ToLocalTime(values.First());
                    }
                }
            }

            return result;
        }

        /// <summary>
        /// Gets the value of a multi-value custom field of type Date.
        /// </summary>
        /// <param name="property">The property expression.</param>
        /// <returns>
        /// The value of the field from the search results.
        /// </returns>
        public override IEnumerable<DateTime> GetValue(DateMultiValuePropertyExpression property)
        {
            IEnumerable<DateTime> result;

            object fieldValue = this.row[property.Name];

            if (fieldValue == null || fieldValue is DBNull)
            {
                result = new List<DateTime>();
            }
            else if (this.row[property.Name] is IEnumerable<DateTime>)
            {
                // Copied into a new list rather than returned as-is, unlike the other multi-value
                // getters.
                result = new List<DateTime>(((IEnumerable<DateTime>)this.row[property.Name]).Select(d => ToLocalTime(d)));
            }
            else
            {
                throw new InvalidResultFieldException(string.Format("The value associated with property '{0}' is not of type 'IEnumerable<DateTime>'. If this property represents a traditional single-value field, please use the corresponding PropertyExpression to access its value.", property.Name));
            }

            return result;
        }

        /// <summary>
        /// Gets the value of a custom field of type String.
        /// </summary>
        /// <param name="property">The property expression.</param>
        /// <returns>The value of the field from the search results.</returns>
        public override string GetValue(StringPropertyExpression property)
        {
            // Null and missing values give an empty string, not null. An empty collection also
            // gives an empty string.
            string result = string.Empty;

            object propertyValue = this.row[property.Name];

            if (propertyValue != null && !(propertyValue is DBNull))
            {
                if (this.row[property.Name] is IEnumerable<string>)
                {
                    IEnumerable<string> values = (IEnumerable<string>)this.row[property.Name];

                    if (values.Count() > 0)
                    {
                        Log.WriteInfo(string.Format("The property '{0}' was accessed using a single-value property expression but it contains a collection as a value. The first entry in that collection was returned. Consider using the multi-value form of this property expression (see: StringPropertyExpression.AsMultiValue()) to avoid an unintentional loss of data.", property.Name));

                        result = values.First();
                    }
                }
                else
                {
                    result = this.row[property.Name].ToString();
                }
            }

            // Language-sensitive fields are stored with a language prefix, which is stripped even
            // from the empty default.
            if (SearchSolrProperty.IsLanguageSensitive(property))
            {
                return SolrFormatter.RemoveLanguagePrefix(result);
            }
            else
            {
                return result;
            }
        }

        /// <summary>
        /// Gets the value of a multi-value custom field of type String.
        /// </summary>
        /// <param name="property">The property expression.</param>
        /// <returns>The value of the field from the search results.</returns>
        public override IEnumerable<string> GetValue(StringMultiValuePropertyExpression property)
        {
            // Unlike the single-value getter, a scalar string here throws instead of being wrapped
            // in a one-item list.
            IEnumerable<string> result;

            object fieldValue = this.row[property.Name];

            if (fieldValue == null || fieldValue is DBNull)
            {
                result = new List<string>();
            }
            else if (fieldValue is IEnumerable<string>)
            {
                result = (IEnumerable<string>)fieldValue;
            }
            else
            {
                throw new InvalidResultFieldException(string.Format("The value associated with property '{0}' is not of type 'IEnumerable<String>'. If this property represents a traditional single-value field, please use the corresponding PropertyExpression to access its value.", property.Name));
            }

            if (SearchSolrProperty.IsLanguageSensitive(property))
            {
                return SolrFormatter.RemoveLanguagePrefix(result);
            }
            else
            {
                return result;
            }
        }

        /// <summary>
        /// Returns the specified date value as it is.
        /// </summary>
        /// <param name="value">The value.</param>
        /// <returns>The unchanged DateTime value.</returns>
        private static DateTime ToLocalTime(DateTime value)
        {
            return value;
        }
    }
}
