using System;
using System.Linq;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo.Core.Validation
{
    /// <summary>
    /// Represents the client id property attribute
    /// </summary>
    [AttributeUsage(AttributeTargets.All)]
    public class ValidationClientIDPropertyAttribute : Attribute
    {
        /// <summary>
        /// This holds the name of a property on the decorated object; GetAttributePropertyValue
        /// reads it through the attribute's Name.
        /// </summary>
        private readonly string _propertyName;

        /// <summary>
        /// Creates the ValidationClientIDPropertyAttribute
        /// </summary>
        /// <param name="propertyName">the property name</param>
        public ValidationClientIDPropertyAttribute(string propertyName)
        {
            _propertyName = propertyName;
        }

        /// <summary>
        /// Gets the attribute name
        /// </summary>
        public string Name
        {
            get { return _propertyName; }
        }
    }
}
