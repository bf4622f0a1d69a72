using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Runtime.Serialization;

using Jallavik.Cms.Search.Exceptions;
using Jallavik.Cms.Search.Expressions;

namespace Jallavik.Cms.Search
{
    /// <summary>
    /// Container class for the result of a search query.
    /// </summary>
    [Serializable]
    public class SearchResultData : ISearchResultData
    {
        /// <summary>
        /// The builder is not serialized; OnDeserialized obtains a fresh one from ObjectFactory, so
        /// a builder passed to a constructor is not kept across a serialization round trip.
        /// </summary>
        [NonSerialized]
        private ISearchResultBuilder resultBuilder;

        /// <summary>
        /// Holds the dictionary returned by the builder's Initialize, which is what gets
        /// serialized; all reads and writes go through resultBuilder rather than this field.
        /// </summary>
        private IDictionary<string, object> row;

        #region Constructors

        /// <summary>
        /// Creates a new instance.
        /// </summary>
        public SearchResultData()
        {
            // The parameterless constructors resolve the builder through ObjectFactory, so
            // ObjectFactory must be able to supply an ISearchResultBuilder before any instance is
            // created.
            resultBuilder = ObjectFactory.Get<ISearchResultBuilder>();
            row = resultBuilder.Initialize();
        }

        /// <summary>
        /// Creates a new instance.
        /// </summary>
        /// <param name="row">Data filled from the search.</param>
        /// <remarks>Assumes the use of the default search data layer.</remarks>
        public SearchResultData(IDictionary<string, object> row)
        {
            resultBuilder = ObjectFactory.Get<ISearchResultBuilder>();
            // The stored row is whatever Initialize returns, not necessarily the dictionary passed
            // in.
            this.row = resultBuilder.Initialize(row);
        }

        /// <summary>
        /// Creates a new instance.
        /// </summary>
        /// <param name="row">Data filled from the search.</param>
        /// <remarks>Assumes the use of the default search data layer.</remarks>
        public SearchResultData(DataRow row)
        {
            resultBuilder = ObjectFactory.Get<ISearchResultBuilder>();
            this.row = resultBuilder.Initialize(row);
        }

        /// <summary>
        /// Creates a new instance.
        /// </summary>
        /// <param name="resultBuilder">Builder to create the result.</param>
        public SearchResultData(ISearchResultBuilder resultBuilder)
        {
            // No null check is made here: a null builder fails on the next line with a
            // NullReferenceException.
            this.resultBuilder = resultBuilder;
            this.row = this.resultBuilder.Initialize();
        }

        /// <summary>
        /// Creates a new instance.
        /// </summary>
        /// <param name="resultBuilder">Builder to create the result.</param>
        /// <param name="row">Data filled from the search.</param>
        public SearchResultData(ISearchResultBuilder resultBuilder, IDictionary<string, object> row)
        {
            this.resultBuilder = resultBuilder;
            this.row = this.resultBuilder.Initialize(row);
        }

        /// <summary>
        /// Creates a new instance.
        /// </summary>
        /// <param name="resultBuilder">Builder to create the result.</param>
        /// <param name="row">Data filled from the search.</param>
        public SearchResultData(ISearchResultBuilder resultBuilder, DataRow row)
        {
            this.resultBuilder = resultBuilder;
            this.row = this.resultBuilder.Initialize(row);
        }

        #endregion

        #region Methods

        /// <summary>
        /// Performs additional configuration when the instance is deserialized.
        /// </summary>
        /// <param name="context">Information serialization context.</param>
        [OnDeserialized]
        private void OnDeserialized(StreamingContext context)
        {
            // Runs after the fields are restored, so the serialized row is available to hand back
            // to the new builder; without this, every member would fail on a null builder after
            // deserialization.
            resultBuilder = ObjectFactory.Get<ISearchResultBuilder>();
            // Reassigns row with the dictionary the builder returns, keeping the field and the
            // builder's state in step.
            row = resultBuilder.Initialize(row);
        }

        #endregion

        #region IContainLinqSearchData Members

        /// <summary>
        /// Gets a shallow interpretation of the number of properties in the result.
        /// </summary>
        /// <remarks>
        /// This number may not exactly represent the number of properties with values.
        /// </remarks>
        public int PropertyCount
        {
            // Comes straight from the builder, so it can count properties that are present but
            // hold no value.
            get { return resultBuilder.PropertyCount; }
        }

        #endregion

        #region Properties

        #region Similarity related Properties

        /// <summary>
        /// A container for Vector-related information calculated in similarty searches.
        /// </summary>
        public SimilarityResponseData Similarity { get; set; }
       

        #endregion

        #region this

        /// <summary>
        /// Gets or sets a specific property value.
        /// </summary>
        /// <param name="propertyName">Name of the property to get or set.</param>
        /// <returns>The property value.</returns>
        public object this[string propertyName]
        {
            // The getter throws InvalidResultFieldException for a name the result does not have;
            // the setter goes to SetValue, which never checks.
            get { return GetValue(propertyName); }
            set { SetValue(propertyName, value); }
        }

        /// <summary>
        /// Gets or sets a specific string property value.
        /// </summary>
        /// <param name="property">Property to get or set.</param>
        /// <returns>The property value.</returns>
        public string this[StringPropertyExpression property]
        {
            // The typed indexers share the same rule: a missing property throws on get, while set
            // is passed to the builder without a check.
            get { return GetValue(property); }
            set { SetValue(property, value); }
        }

        /// <summary>
        /// Gets or sets a specific decimal property value.
        /// </summary>
        /// <param name="property">Property to get or set.</param>
        /// <returns>The property value.</returns>
        public double this[DecimalPropertyExpression property]
        {
            get { return GetValue(property); }
            set { SetValue(property, value); }
        }

        /// <summary>
        /// Gets or sets a specific integer property value.
        /// </summary>
        /// <param name="property">Property to get or set.</param>
        /// <returns>The property value.</returns>
        public long this[IntegerPropertyExpression property]
        {
            get { return GetValue(property); }
            set { SetValue(property, value); }
        }

        /// <summary>
        /// Gets or sets a specific date property value.
        /// </summary>
        /// <param name="property">Property to get or set.</param>
        /// <returns>The property value.</returns>
        public DateTime this[DatePropertyExpression property]
        {
            get { return GetValue(property); }
            set { SetValue(property, value); }
        }

        /// <summary>
        /// Gets or sets a specific boolean property value.
        /// </summary>
        /// <param name="property">Property to get or set.</param>
        /// <returns>The property value.</returns>
        public bool this[BooleanPropertyExpression property]
        {
            get { return GetValue(property); }
            set { SetValue(property, value); }
        }

        /// <summary>
        /// Gets or sets a specific string property value.
        /// </summary>
        /// <param name="m">Property to get or set.</param>
        /// <returns>The property value.</returns>
        public IEnumerable<string> this[StringMultiValuePropertyExpression m]
        {
            get { return GetValue(m); }
            set { SetValue(m, value); }
        }

        /// <summary>
        /// Gets or sets a specific integer property value.
        /// </summary>
        /// <param name="m">Property to get or set.</param>
        /// <returns>The property value.</returns>
        public IEnumerable<long> this[IntegerMultiValuePropertyExpression m]
        {
            get { return GetValue(m); }
            set { SetValue(m, value); }
        }

        /// <summary>
        /// Gets or sets a specific decimal property value.
        /// </summary>
        /// <param name="m">Property to get or set.</param>
        /// <returns>The property value.</returns>
        public IEnumerable<double> this[DecimalMultiValuePropertyExpression m]
        {
            get { return GetValue(m); }
            set { SetValue(m, value); }
        }

        /// <summary>
        /// Gets or sets a specific boolean property value.
        /// </summary>
        /// <param name="m">Property to get or set.</param>
        /// <returns>The property value.</returns>
        public IEnumerable<bool> this[BooleanMultiValuePropertyExpression m]
        {
            get { return GetValue(m); }
            set { SetValue(m, value); }
        }

        /// <summary>
        /// Gets or sets a specific date property value.
        /// </summary>
        /// <param name="m">Property to get or set.</param>
        /// <returns>The property value.</returns>
        public IEnumerable<DateTime> this[DateMultiValuePropertyExpression m]
        {
            get { return GetValue(m); }
            set { SetValue(m, value); }
        }

        #endregion

        #endregion

        #region IContainLinqSearchData Members

        /// <summary>
        /// Gets a value indicating whether a specific property is null or not.
        /// </summary>
        /// <param name="property">Property to evaluate for null.</param>
        /// <returns>True if property is null, false otherwise.</returns>
        public bool IsNull(PropertyExpression property)
        {
            // Each read method checks for the property first, so asking about an unknown property
            // throws InvalidResultFieldException instead of returning a default.
            if (!resultBuilder.HasProperty(property))
            {
                throw new InvalidResultFieldException(string.Format("The property '{0}' does not exist in this result set.", property.Name));
            }

            return resultBuilder.IsNull(property.Name);
        }

        /// <summary>
        /// Gets a value indicating whether a specific property is null or not.
        /// </summary>
        /// <param name="propertyName">Name of property to evaluate for null.</param>
        /// <returns>True if property is null, false otherwise.</returns>
        public bool IsNull(string propertyName)
        {
            if (!resultBuilder.HasProperty(propertyName))
            {
                throw new InvalidResultFieldException(string.Format("The property '{0}' does not exist in this result set.", propertyName));
            }

            return resultBuilder.IsNull(propertyName);
        }

        /// <summary>
        /// Gets a value indicating whether the result set includes the specified property.
        /// </summary>
        /// <param name="property">Field to evaluate.</param>
        /// <returns>True if property exists in the result set, false otherwise.</returns>
        public bool HasColumn(PropertyExpression property)
        {
            // Unlike IsNull, IsMultiValue and GetValue, this never throws for an unknown property;
            // use it to test before reading.
            return resultBuilder.HasProperty(property);
        }

        /// <summary>
        /// Gets a value indicating whether the result set includes the specified property.
        /// </summary>
        /// <param name="propertyName">Name of field to evaluate.</param>
        /// <returns>True if property exists in the result set, false otherwise.</returns>
        public bool HasProperty(string propertyName)
        {
            return resultBuilder.HasProperty(propertyName);
        }

        /// <summary>
        /// Gets a value indicating whether a specific property is multi-value or not.
        /// </summary>
        /// <param name="property">Property to evaluate if multi-value.</param>
        /// <returns>True if property is multi-value, false otherwise.</returns>
        public bool IsMultiValue(PropertyExpression property)
        {
            if (!resultBuilder.HasProperty(property))
            {
                throw new InvalidResultFieldException(string.Format("The property '{0}' does not exist in this result set.", property.Name));
            }

            return resultBuilder.IsMultiValue(property.Name);
        }

        /// <summary>
        /// Gets a value indicating whether a specific property is multi-value or not.
        /// </summary>
        /// <param name="propertyName">Name of property to evaluate if multi-value.</param>
        /// <returns>True if property is multi-value, false otherwise.</returns>
        public bool IsMultiValue(string propertyName)
        {
            if (!resultBuilder.HasProperty(propertyName))
            {
                throw new InvalidResultFieldException(string.Format("The property '{0}' does not exist in this result set.", propertyName));
            }

            return resultBuilder.IsMultiValue(propertyName);
        }

        /// <summary>
        /// Gets a specific property value.
        /// </summary>
        /// <param name="propertyName">Name of the property to get.</param>
        /// <returns>The property value.</returns>
        public object GetValue(string propertyName)
        {
            if (!resultBuilder.HasProperty(propertyName))
            {
                throw new InvalidResultFieldException(string.Format("The property '{0}' does not exist in this result set.", propertyName));
            }

            return resultBuilder.GetValue(propertyName);
        }

        /// <summary>
        /// Gets a specific string property value.
        /// </summary>
        /// <param name="property">Property to get.</param>
        /// <returns>The property value.</returns>
        public string GetValue(StringPropertyExpression property)
        {
            if (!resultBuilder.HasProperty(property))
            {
                throw new InvalidResultFieldException(string.Format("The property '{0}' does not exist in this result set.", property.Name));
            }

            return resultBuilder.GetValue(property);
        }

        /// <summary>
        /// Gets a specific decimal property value.
        /// </summary>
        /// <param name="property">Property to get.</param>
        /// <returns>The property value.</returns>
        public double GetValue(DecimalPropertyExpression property)
        {
            if (!resultBuilder.HasProperty(property))
            {
                throw new InvalidResultFieldException(string.Format("The property '{0}' does not exist in this result set.", property.Name));
            }

            return resultBuilder.GetValue(property);
        }

        /// <summary>
        /// Gets a specific integer property value.
        /// </summary>
        /// <param name="property">Property to get.</param>
        /// <returns>The property value.</returns>
        public long GetValue(IntegerPropertyExpression property)
        {
            if (!resultBuilder.HasProperty(property))
            {
                throw new InvalidResultFieldException(string.Format("The property '{0}' does not exist in this result set.", property.Name));
            }

            return resultBuilder.GetValue(property);
        }

        /// <summary>
        /// Gets a specific date property value.
        /// </summary>
        /// <param name="property">Property to get.</param>
        /// <returns>The property value.</returns>
        public DateTime GetValue(DatePropertyExpression property)
        {
            if (!resultBuilder.HasProperty(property))
            {
                throw new InvalidResultFieldException(string.Format("The property '{0}' does not exist in this result set.", property.Name));
            }

            return resultBuilder.GetValue(property);
        }

        /// <summary>
        /// Gets a specific boolean property value.
        /// </summary>
        /// <param name="property">Property to get.</param>
        /// <returns>The property value.</returns>
        public bool GetValue(BooleanPropertyExpression property)
        {
            if (!resultBuilder.HasProperty(property))
            {
                throw new InvalidResultFieldException(string.Format("The property '{0}' does not exist in this result set.", property.Name));
            }

            return resultBuilder.GetValue(property);
        }

        /// <summary>
        /// Gets a specific string property value.
        /// </summary>
        /// <param name="property">Property to get.</param>
        /// <returns>The property value.</returns>
        public IEnumerable<string> GetValue(StringMultiValuePropertyExpression property)
        {
            if (!resultBuilder.HasProperty(property))
            {
                throw new InvalidResultFieldException(string.Format("The property '{0}' does not exist in this result set.", property.Name));
            }

            return resultBuilder.GetValue(property);
        }

        /// <summary>
        /// Gets a specific decimal property value.
        /// </summary>
        /// <param name="property">Property to get.</param>
        /// <returns>The property value.</returns>
        public IEnumerable<double> GetValue(DecimalMultiValuePropertyExpression property)
        {
            if (!resultBuilder.HasProperty(property))
            {
                throw new InvalidResultFieldException(string.Format("The property '{0}' does not exist in this result set.", property.Name));
            }

            return resultBuilder.GetValue(property);
        }

        /// <summary>
        /// Gets a specific integer property value.
        /// </summary>
        /// <param name="property">Property to get.</param>
        /// <returns>The property value.</returns>
        public IEnumerable<long> GetValue(IntegerMultiValuePropertyExpression property)
        {
            if (!resultBuilder.HasProperty(property))
            {
                throw new InvalidResultFieldException(string.Format("The property '{0}' does not exist in this result set.", property.Name));
            }

            return resultBuilder.GetValue(property);
        }

        /// <summary>
        /// Gets a specific date property value.
        /// </summary>
        /// <param name="property">Property to get.</param>
        /// <returns>The property value.</returns>
        public IEnumerable<DateTime> GetValue(DateMultiValuePropertyExpression property)
        {
            if (!resultBuilder.HasProperty(property))
            {
                throw new InvalidResultFieldException(string.Format("The property '{0}' does not exist in this result set.", property.Name));
            }

            return resultBuilder.GetValue(property);
        }

        /// <summary>
        /// Gets a specific boolean property value.
        /// </summary>
        /// <param name="property">Property to get.</param>
        /// <returns>The property value.</returns>
        public IEnumerable<bool> GetValue(BooleanMultiValuePropertyExpression property)
        {
            if (!resultBuilder.HasProperty(property))
            {
                throw new InvalidResultFieldException(string.Format("The property '{0}' does not exist in this result set.", property.Name));
            }

            return resultBuilder.GetValue(property);
        }

        /// <summary>
        /// Sets a specific property value.
        /// </summary>
        /// <param name="propertyName">Name of the property to set.</param>
        /// <param name="value">Value to set.</param>
        public void SetValue(string propertyName, object value)
        {
            // No existence check is made before setting; whether a new property can be added this
            // way is up to the builder.
            resultBuilder.SetValue(propertyName, value);
        }

        /// <summary>
        /// Sets a specific boolean property value.
        /// </summary>
        /// <param name="property">Property to set.</param>
        /// <param name="value">Value to set.</param>
        public void SetValue(BooleanPropertyExpression property, bool value)
        {
            resultBuilder.SetValue(property, value);
        }

        /// <summary>
        /// Sets a specific date property value.
        /// </summary>
        /// <param name="property">Property to set.</param>
        /// <param name="value">Value to set.</param>
        public void SetValue(DatePropertyExpression property, DateTime value)
        {
            resultBuilder.SetValue(property, value);
        }

        /// <summary>
        /// Sets a specific integer property value.
        /// </summary>
        /// <param name="property">Property to set.</param>
        /// <param name="value">Value to set.</param>
        public void SetValue(IntegerPropertyExpression property, long value)
        {
            resultBuilder.SetValue(property, value);
        }

        /// <summary>
        /// Sets a specific decimal property value.
        /// </summary>
        /// <param name="property">Property to set.</param>
        /// <param name="value">Value to set.</param>
        public void SetValue(DecimalPropertyExpression property, double value)
        {
            resultBuilder.SetValue(property, value);
        }

        /// <summary>
        /// Sets a specific string property value.
        /// </summary>
        /// <param name="property">Property to set.</param>
        /// <param name="value">Value to set.</param>
        public void SetValue(StringPropertyExpression property, string value)
        {
            resultBuilder.SetValue(property, value);
        }

        /// <summary>
        /// Sets a specific string property value.
        /// </summary>
        /// <param name="property">Property to set.</param>
        /// <param name="value">Value to set.</param>
        public void SetValue(StringMultiValuePropertyExpression property, IEnumerable<string> value)
        {
            resultBuilder.SetValue(property, value);
        }

        /// <summary>
        /// Sets a specific integer property value.
        /// </summary>
        /// <param name="property">Property to set.</param>
        /// <param name="value">Value to set.</param>
        public void SetValue(IntegerMultiValuePropertyExpression property, IEnumerable<long> value)
        {
            resultBuilder.SetValue(property, value);
        }

        /// <summary>
        /// Sets a specific decimal property value.
        /// </summary>
        /// <param name="property">Property to set.</param>
        /// <param name="value">Value to set.</param>
        public void SetValue(DecimalMultiValuePropertyExpression property, IEnumerable<double> value)
        {
            resultBuilder.SetValue(property, value);
        }

        /// <summary>
        /// Sets a specific boolean property value.
        /// </summary>
        /// <param name="property">Property to set.</param>
        /// <param name="value">Value to set.</param>
        public void SetValue(BooleanMultiValuePropertyExpression property, IEnumerable<bool> value)
        {
            resultBuilder.SetValue(property, value);
        }

        /// <summary>
        /// Sets a specific date property value.
        /// </summary>
        /// <param name="property">Property to set.</param>
        /// <param name="value">Value to set.</param>
        public void SetValue(DateMultiValuePropertyExpression property, IEnumerable<DateTime> value)
        {
            resultBuilder.SetValue(property, value);
        }

        #endregion
    }
}
