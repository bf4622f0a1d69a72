/*
 * Derives Solr field names from logical properties by formatting the name into a prefixed pattern:
 * exact_ for exact string fields and single_ for sort fields. The derived field keeps the
 * property's value type, and a multi-value input is turned back into its multi-value form. The
 * class also holds the default full-text field, named text, and the list of properties treated as
 * language sensitive. Sort handlers pass any property to CreateSortProperty, which dispatches on
 * the runtime type to the typed overloads; these all go through the private formatting helpers.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Jallavik.Cms.Search.Expressions;
using Jallavik.Cms.Search;

namespace Jallavik.Cms.Search.Solr
{
    /// <summary>
    /// NOT for public consumption. This class name may change without warning.
    /// </summary>
    public class SearchSolrProperty
    {
        #region Constants
        /// <summary>
        /// Example: a property named title becomes single_title as a sort field and exact_title as
        /// an exact field; the prefix is put in front of the name as given.
        /// </summary>
        private const string SortPropertyNameFormat = "single_{0}";
        private const string ExactPropertyNameFormat = "exact_{0}";
        #endregion

        #region Fields
        public static readonly StringPropertyExpression Default;
        /// <summary>
        /// IsLanguageSensitive checks membership against this list, which holds the default text
        /// field and the content Title property.
        /// </summary>
        public static readonly List<PropertyExpression> LanguageSensitive;

        private static SolrPropertyNameResolver propertyNameResolver = new SolrPropertyNameResolver();
        #endregion

        #region Constructors
        static SearchSolrProperty()
        {
            // Default must be created before LanguageSensitive, because the list includes it.
            Default = PropertyExpression.CreateStringProperty("text");
            LanguageSensitive = new List<PropertyExpression> { Default, SearchContentProperty.Title };
        }
        #endregion

        #region Public Methods
        /// <summary>
        /// The exact field is built as a single-value string property and then converted with
        /// AsMultiValue, so the caller gets back the multi-value type it passed in.
        /// </summary>
        public static StringMultiValuePropertyExpression CreateExactStringProperty(StringMultiValuePropertyExpression property)
        {
            return CreateExactStringProperty(property.Name).AsMultiValue();
        }

        public static StringPropertyExpression CreateExactStringProperty(StringPropertyExpression property)
        {
            return CreateExactStringProperty(property.Name);
        }
        #endregion

        #region Internal Methods
        /// <summary>
        /// Dispatch uses a chain of is checks, and the first match wins; only the string, integer,
        /// decimal, date and boolean types, each in single- and multi-value form, are supported.
        /// Any other type throws NotSupportedException naming that type, and a null property also
        /// fails, because every is check is false and GetType is then called on null.
        /// </summary>
        internal static PropertyExpression CreateSortProperty(PropertyExpression property)
        {
            PropertyExpression result;

            if (property is StringPropertyExpression)
            {
                result = CreateSortProperty(property as StringPropertyExpression);
            }
            else if (property is StringMultiValuePropertyExpression)
            {
                result = CreateSortProperty(property as StringMultiValuePropertyExpression);
            }
            else if (property is IntegerPropertyExpression)
            {
                result = CreateSortProperty(property as IntegerPropertyExpression);
            }
            else if (property is IntegerMultiValuePropertyExpression)
            {
                result = CreateSortProperty(property as IntegerMultiValuePropertyExpression);
            }
            else if (property is DecimalPropertyExpression)
            {
                result = CreateSortProperty(property as DecimalPropertyExpression);
            }
            else if (property is DecimalMultiValuePropertyExpression)
            {
                result = CreateSortProperty(property as DecimalMultiValuePropertyExpression);
            }
            else if (property is DatePropertyExpression)
            {
                result = CreateSortProperty(property as DatePropertyExpression);
            }
            else if (property is DateMultiValuePropertyExpression)
            {
                result = CreateSortProperty(property as DateMultiValuePropertyExpression);
            }
            else if (property is BooleanPropertyExpression)
            {
                result = CreateSortProperty(property as BooleanPropertyExpression);
            }
            else if (property is BooleanMultiValuePropertyExpression)
            {
                result = CreateSortProperty(property as BooleanMultiValuePropertyExpression);
            }
            else
            {
                throw new NotSupportedException(string.Format(
                    "The PropertyExpression '{0}' is not supported by this method.",
                    property.GetType().Name)
                    );
            }

            return result;
        }

        /// <summary>
        /// Each multi-value overload builds a single-value sort field of the same value type and
        /// converts it. For example, a multi-value date property named published becomes a
        /// multi-value date property named single_published.
        /// </summary>
        internal static StringMultiValuePropertyExpression CreateSortProperty(StringMultiValuePropertyExpression property)
        {
            return CreateStringSortProperty(property.Name).AsMultiValue();
        }

        internal static StringPropertyExpression CreateSortProperty(StringPropertyExpression property)
        {
            return CreateStringSortProperty(property.Name);
        }

        internal static IntegerMultiValuePropertyExpression CreateSortProperty(IntegerMultiValuePropertyExpression property)
        {
            return CreateIntegerSortProperty(property.Name).AsMultiValue();
        }

        internal static IntegerPropertyExpression CreateSortProperty(IntegerPropertyExpression property)
        {
            return CreateIntegerSortProperty(property.Name);
        }

        internal static DecimalMultiValuePropertyExpression CreateSortProperty(DecimalMultiValuePropertyExpression property)
        {
            return CreateDecimalSortProperty(property.Name).AsMultiValue();
        }

        internal static DecimalPropertyExpression CreateSortProperty(DecimalPropertyExpression property)
        {
            return CreateDecimalSortProperty(property.Name);
        }

        internal static DateMultiValuePropertyExpression CreateSortProperty(DateMultiValuePropertyExpression property)
        {
            return CreateDateSortProperty(property.Name).AsMultiValue();
        }

        internal static DatePropertyExpression CreateSortProperty(DatePropertyExpression property)
        {
            return CreateDateSortProperty(property.Name);
        }

        internal static BooleanMultiValuePropertyExpression CreateSortProperty(BooleanMultiValuePropertyExpression property)
        {
            return CreateBooleanSortProperty(property.Name).AsMultiValue();
        }

        internal static BooleanPropertyExpression CreateSortProperty(BooleanPropertyExpression property)
        {
            return CreateBooleanSortProperty(property.Name);
        }

        /// <summary>
        /// Membership uses List.Contains, so it follows whatever equality PropertyExpression
        /// defines; only Default and Title are in the list when it is first built.
        /// </summary>
        internal static bool IsLanguageSensitive(PropertyExpression property)
        {
            return LanguageSensitive.Contains(property);
        }
        #endregion

        #region Private Methods
        /// <summary>
        /// The name is formatted with the exact_ pattern and always produces a string property.
        /// </summary>
        private static StringPropertyExpression CreateExactStringProperty(string name)
        {
            return PropertyExpression.CreateStringProperty(string.Format(ExactPropertyNameFormat, name));
        }

        /// <summary>
        /// The typed sort helpers differ only in which PropertyExpression factory they call, so the
        /// value type carries over into the sort field.
        /// </summary>
        private static StringPropertyExpression CreateStringSortProperty(string name)
        {
            return PropertyExpression.CreateStringProperty(string.Format(SortPropertyNameFormat, name));
        }

        private static IntegerPropertyExpression CreateIntegerSortProperty(string name)
        {
            return PropertyExpression.CreateIntegerProperty(string.Format(SortPropertyNameFormat, name));
        }

        private static DecimalPropertyExpression CreateDecimalSortProperty(string name)
        {
            return PropertyExpression.CreateDecimalProperty(string.Format(SortPropertyNameFormat, name));
        }

        private static DatePropertyExpression CreateDateSortProperty(string name)
        {
            return PropertyExpression.CreateDateProperty(string.Format(SortPropertyNameFormat, name));
        }

        private static BooleanPropertyExpression CreateBooleanSortProperty(string name)
        {
            return PropertyExpression.CreateBooleanProperty(string.Format(SortPropertyNameFormat, name));
        }
        #endregion
    }
}
