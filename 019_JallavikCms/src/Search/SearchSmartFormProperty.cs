using System;
using System.Collections.Generic;
using Jallavik.Cms.Search.Expressions;

namespace Jallavik.Cms.Search
{
    /// <summary>
    /// Builds SmartForm-category property expressions from XPaths, normalising the XPath into a
    /// property name first.
    /// </summary>
    public static class SearchSmartFormProperty        
    {
        /// <summary>
        /// Gets the string property for a smart form.
        /// </summary>
        /// <param name="xPath">The xPath.</param>
        /// <returns>StringPropertyExpression</returns>
        public static StringPropertyExpression GetStringProperty(string xPath)
        {
            return PropertyExpression.CreateStringProperty(CleanSmartFormPropertyName(xPath), PropertyCategory.SmartForm);
        }

        /// <summary>
        /// Gets the integer property for a smart form.
        /// </summary>
        /// <param name="xPath">The xPath.</param>
        /// <returns>IntegerPropertyExpression</returns>
        public static IntegerPropertyExpression GetIntegerProperty(string xPath)
        {
            return PropertyExpression.CreateIntegerProperty(CleanSmartFormPropertyName(xPath), PropertyCategory.SmartForm);
        }

        /// <summary>
        /// Gets the decimal property for a smart form.
        /// </summary>
        /// <param name="xPath">The XPath.</param>
        /// <returns>DecimalPropertyExpression</returns>
        public static DecimalPropertyExpression GetDecimalProperty(string xPath)
        {
            return PropertyExpression.CreateDecimalProperty(CleanSmartFormPropertyName(xPath), PropertyCategory.SmartForm);
        }

        /// <summary>
        /// Gets the date property for a smart form.
        /// </summary>
        /// <param name="xPath">The XPath.</param>
        /// <returns>DatePropertyExpression</returns>
        public static DatePropertyExpression GetDateProperty(string xPath)
        {
            return PropertyExpression.CreateDateProperty(CleanSmartFormPropertyName(xPath), PropertyCategory.SmartForm);
        }

        /// <summary>
        /// Gets the boolean property for a smart form.
        /// </summary>
        /// <param name="xPath">The xPath.</param>
        /// <returns>BooleanPropertyExpression</returns>
        public static BooleanPropertyExpression GetBooleanProperty(string xPath)
        {
            return PropertyExpression.CreateBooleanProperty(CleanSmartFormPropertyName(xPath), PropertyCategory.SmartForm);
        }

        /// <summary>
        /// Cleans the name of the smart form property.
        /// </summary>
        /// <param name="xpath">string path</param>
        /// <returns>Modified path.</returns>
        private static string CleanSmartFormPropertyName(string xpath)
        {
            // The order matters: strip "text()" first, then any other trailing "()", then one
            // trailing "/". For example "/Root/Price/text()" becomes "/root/price/" and then
            // "/root/price".
            xpath = ReplaceEnding(xpath, "text()", "");
            xpath = ReplaceEnding(xpath, "()", "");
            xpath = ReplaceEnding(xpath, "/", "");

            return xpath;
        }

        /// <summary>
        /// Replaces the ending of a string with the new ending.
        /// </summary>
        /// <param name="fullString">The full string.</param>
        /// <param name="oldEnding">The old ending.</param>
        /// <param name="newEnding">The new ending.</param>
        /// <returns>Modified string</returns>
        private static string ReplaceEnding(string fullString, string oldEnding, string newEnding)
        {
            // All three strings are lowercased, so the result is lowercase even when nothing is
            // replaced, and matching ignores case.
            fullString = fullString.ToLower();
            oldEnding = oldEnding.ToLower();
            newEnding = newEnding.ToLower();

            // Only one occurrence at the very end is removed: "a//" becomes "a/".
            if (fullString.EndsWith(oldEnding))
            {
                var start = fullString.LastIndexOf(oldEnding);
                fullString = fullString.Remove(start);
                fullString += newEnding;
            }

            return fullString;
        }
        
    }
}
