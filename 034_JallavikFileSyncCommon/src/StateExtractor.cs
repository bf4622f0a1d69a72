/*
 * Turns data rows, string lists and arbitrary objects into one-line text for logs. Each entry
 * point returns "<increase log level>" when the requested level is not allowed. Object dumps walk
 * public properties by reflection. Collections show up to four non-empty items, IDictionary<,>
 * properties show up to four key-value pairs, class-typed properties recurse in parentheses, and
 * other values appear as Name=value. A visited list shared within one dump skips objects already
 * seen, and a static lock lets only one object dump run at a time.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Reflection;
using System.Text;

namespace Jallavik.FileSync.Common
{
    public static class StateExtractor
    {
        #region Extract all States similar to TO (property-key-value pairs) string

        private static object _getPropertyValuesSyncLock = new object();

        public static string GetPropertyValues(DataRow row, int logLevel)
        {
            // The level check comes first, so even a null row yields "<increase log level>" when
            // the level is off.
            if (!LogLevel.Allowed(logLevel)) return "<increase log level>";

            if (row == null) return "NULL";

            var valueBuilder = new System.Text.StringBuilder();
            valueBuilder.Append("[");

            for (int i = 0; i < row.Table.Columns.Count; i++)
            {
                var columnValue = "NULL";
                // Null and DBNull.Value both show as NULL, so a row (7, DBNull, "x") prints "[7,
                // NULL, x]".
                if (row[row.Table.Columns[i]] != null && row[row.Table.Columns[i]] != DBNull.Value)
                {
                    columnValue = row[row.Table.Columns[i]].ToString();
                }

                if (i == 0)
                {
                    valueBuilder.Append(columnValue);
                }
                else
                {
                    valueBuilder.Append(", " + columnValue);
                }
            }

            valueBuilder.Append("]");

            return valueBuilder.ToString();
        }

        /// <summary>
        /// For example, ["a", "", " "] gives "a, NULL_OR_EMPTY, NULL_OR_SPACE". A null list gives
        /// "NULL" and an empty list gives "EMPTY".
        /// </summary>
        public static string GetPropertyValues(List<string> collection, int logLevel)
        {
            if (!LogLevel.Allowed(logLevel)) return "<increase log level>";

            if (collection == null) return "NULL"; 

            if (collection.Count == 0) return "EMPTY";

            var valueBuilder = new System.Text.StringBuilder();

            for (int i = 0; i < collection.Count; i++)
            {
                if (i == 0)
                {
                    if (string.IsNullOrEmpty(collection[i]))
                    {
                        valueBuilder.Append("NULL_OR_EMPTY");
                    }
                    else if (string.IsNullOrWhiteSpace(collection[i]))
                    {
                        valueBuilder.Append("NULL_OR_SPACE");
                    }
                    else
                    {
                        valueBuilder.Append(collection[i]);
                    }
                }
                else
                {
                    if (string.IsNullOrEmpty(collection[i]))
                    {
                        valueBuilder.Append(", NULL_OR_EMPTY");
                    }
                    else if (string.IsNullOrWhiteSpace(collection[i]))
                    {
                        valueBuilder.Append(", NULL_OR_SPACE");
                    }
                    else
                    {
                        valueBuilder.Append(", " + collection[i]);
                    }
                }
            }

            return valueBuilder.ToString();
        }

        public static string GetPropertyValues(object statefulObject)
        {
            return GetPropertyValues(statefulObject, int.MaxValue, LogLevel.Normal);
        }

        public static string GetPropertyValues(object statefulObject, int maxLength)
        {
            return GetPropertyValues(statefulObject, maxLength, LogLevel.Normal);
        }

        public static string GetPropertyValues(object statefulObject, int maxLength = int.MaxValue, int logLevel = LogLevel.Normal)
        {
            if (!LogLevel.Allowed(logLevel)) return "<increase log level>";

            lock (_getPropertyValuesSyncLock)
            {
                var alreadyParsed = new List<object>();
                var valueBuilder = new StringBuilder();
                // A new visited list is made for each dump, so cycle detection never carries over
                // between calls.
                var returnValue = InternalGetPropertyValues(statefulObject, maxLength, valueBuilder, alreadyParsed, logLevel);

                return returnValue;
            }
        }

        private static string InternalGetPropertyValues(object statefulObject, int maxLength, StringBuilder valueBuilder, List<object> alreadyParsed, int logLevel)
        {
            if (!LogLevel.Allowed(logLevel)) return "<increase log level>";

            if (statefulObject == null) return "NULL";

            // Contains compares with Equals, so an object equal to one already visited also yields
            // empty text.
            if (alreadyParsed.Contains(statefulObject)) return "";

            if (statefulObject is IEnumerable)
            {
                int index = 0;
                // Each item is formatted into its own builder but shares the visited list, so
                // cycle tracking carries across collection items.
                foreach (var item in (IEnumerable)statefulObject)
                {
                    var obtainedResult = InternalGetPropertyValues(item, maxLength, new StringBuilder(), alreadyParsed, logLevel);
                    if (!string.IsNullOrEmpty(obtainedResult))
                    {
                        // Items with empty results are dropped but still advance the index, giving
                        // gaps such as "item[0]=…,item[2]=…,".
                        valueBuilder.AppendFormat("item[{0}]={1},", index, obtainedResult);
                    }
                    index++;
                }

                alreadyParsed.Add(statefulObject);
                return valueBuilder.ToString();
            }

            var propertyList = statefulObject.GetType().GetProperties();
            alreadyParsed.Add(statefulObject);
            for (int index = 0; index < propertyList.Length; index++)
            {
                ReadPropertyValue(statefulObject, valueBuilder, propertyList[index], alreadyParsed, maxLength, logLevel);

                // The limit is checked only after a whole property is written, so the text can run
                // past maxLength. With a limit of 20, a property that takes the text from 15 to 25
                // characters stops the loop at 25. int.MaxValue turns the check off.
                if (maxLength != int.MaxValue && valueBuilder.Length >= maxLength)
                {
                    return valueBuilder.ToString();
                }
            }

            return valueBuilder.ToString();
        }

        private static void ReadPropertyValue(object statefulObject, StringBuilder valueBuilder, PropertyInfo property, List<object> alreadyParsed, int maxLength, int logLevel)
        {
            object propertyValue = null;
            var propertyValueString = "";
            int index = 0;

            // String is excluded because it is IEnumerable. A property typed exactly as
            // IDictionary<,> goes to the next branch, while concrete dictionary types stay here
            // and print their entries' ToString.
            if (property.PropertyType != typeof(string) && typeof(IEnumerable).IsAssignableFrom(property.PropertyType)
                && !(property.PropertyType.IsGenericType && property.PropertyType.GetGenericTypeDefinition() == typeof(IDictionary<,>)))
            {
                valueBuilder.AppendFormat("{0}=(", property.Name);

                var currentIndex = 0;
                index = 0;

                foreach (var item in (IEnumerable)property.GetValue(statefulObject, null) ?? new object[0])
                {
                    // At most four non-empty items are printed, and "..." appears only when a
                    // fifth item exists. For [a, "", b, c, d, e] this gives
                    // "(item[0]=a,item[2]=b,item[3]=c,item[4]=d,...)".
                    if (index > 3)
                    {
                        valueBuilder.Append("...");
                        break;
                    }

                    if (item != null && !string.IsNullOrEmpty(item.ToString()))
                    {
                        valueBuilder.AppendFormat("item[{0}]={1},", currentIndex, item);
                        index++;
                    }
                    currentIndex++;
                }
                valueBuilder.Append(")");
                alreadyParsed.Add(statefulObject);
                return;
            }

            if (property.PropertyType.IsGenericType && property.PropertyType.GetGenericTypeDefinition() == typeof(IDictionary<,>))
            {
                var dictionary = property.GetValue(statefulObject, null);
                IEnumerable keys = (IEnumerable)property.PropertyType.GetProperty("Keys").GetValue(dictionary, null);
                valueBuilder.AppendFormat("{0}=[", property.Name);
                index = 0;
                foreach (object key in keys)
                {
                    if (index > 3)
                    {
                        valueBuilder.Append("...");
                        break;
                    }

                    // Values are read through the interface's indexer getter. Pairs with a null
                    // key or value are skipped and not counted toward the four.
                    var value = property.PropertyType.GetMethod("get_Item").Invoke(dictionary, new object[] { key });
                    if (key != null && value != null)
                    {
                        valueBuilder.AppendFormat("key[{0}]={1},", key, value);
                        index++;
                    }
                }
                valueBuilder.Append("]");
                alreadyParsed.Add(statefulObject);
                return;
            }

            // Interface types are not classes, so an interface-typed property that is not a
            // collection falls through to the ToString branch below. A null value here shows as
            // "Name=(NULL)".
            if (
                            !property.PropertyType.IsValueType && 
                            !property.PropertyType.IsPrimitive &&
                            property.PropertyType.IsClass
               )
            {
                // Nested objects get their own builder but share the visited list, so their text
                // is appended once as the returned string.
                valueBuilder.Append(string.Format("{0}=({1})", property.Name, InternalGetPropertyValues(property.GetValue(statefulObject, null), maxLength, new StringBuilder(), alreadyParsed, logLevel)));
                alreadyParsed.Add(statefulObject);
                return;
            }

            propertyValue = property.GetValue(statefulObject, null);
            alreadyParsed.Add(statefulObject);

            propertyValueString = propertyValue != null ? propertyValue.ToString() : "";

            // Null values and values whose ToString is empty are left out entirely; a Count of 3
            // adds "Count=3,".
            if (!string.IsNullOrEmpty(propertyValueString))
            {
                valueBuilder.Append(string.Format("{0}={1},", property.Name, propertyValueString));
            }
        }

        #endregion
    }
}
