/*
 * Reads typed values from an XElement's children and attributes, returning null or false instead
 * of throwing when the parent, name or value is missing or unparseable.
 */
using System.Xml.Linq;
using System;

namespace Jallavik.FileSync.Common
{
    public static class XElementParser
    {
        /// <summary>
        /// The name becomes an XName with no namespace, and only the first matching child is read;
        /// Guid.Empty yields null just as an unparseable value does.
        /// </summary>
        public static Guid? GetGuidElementValue(XElement parentElement, string elementName)
        {
            if(parentElement == null || string.IsNullOrEmpty(elementName))
            {
                return null;
            }

            XElement elm = parentElement.Element(elementName);
            if(elm != null)
            {
                Guid guidValue = Guid.Empty;
                if(Guid.TryParse(elm.Value, out guidValue) && guidValue != Guid.Empty)
                {
                    return guidValue;
                }
            }
            return null;
        }

        public static string GetStringElementValue(XElement parentElement, string elementName)
        {
            if(parentElement == null || string.IsNullOrEmpty(elementName))
            {
                return null;
            }

            XElement elm = parentElement.Element(elementName);
            if(elm != null)
            {
                // Value joins all descendant text, and an empty element gives an empty string
                // rather than null.
                return elm.Value;
            }
            return null;
        }

        public static bool GetBoolAttributeValue(XElement parentElement, string attributeName)
        {
            if(parentElement == null || string.IsNullOrEmpty(attributeName))
            {
                return false;
            }

            XAttribute attr = parentElement.Attribute(attributeName);
            bool boolValue = false;
            // bool.TryParse accepts only true or false, in any case, so "1" or "yes" gives false,
            // the same as a missing attribute.
            if(attr != null && bool.TryParse(attr.Value, out boolValue))
            {
                return boolValue;
            }

            return false;
        }
    }
}
