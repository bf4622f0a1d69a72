// Stand-in for Microsoft.Practices.EnterpriseLibrary.Common (Enterprise Library): loads a string
// from a generated resource class, as the Validation block's message templates need.
using System;
using System.Reflection;

namespace Microsoft.Practices.EnterpriseLibrary.Common
{
    /// <summary>Reads named strings from resource classes.</summary>
    public static class ResourceStringLoader
    {
        /// <summary>
        /// Reads the string named <paramref name="resourceName"/> from the resource class
        /// <paramref name="resourceType"/> (its static property of that name). Gives null when the
        /// type or the name is missing.
        /// </summary>
        public static string LoadString(Type resourceType, string resourceName)
        {
            if (resourceType == null || string.IsNullOrEmpty(resourceName)) return null;
            PropertyInfo property = resourceType.GetProperty(resourceName, BindingFlags.Static | BindingFlags.Public | BindingFlags.NonPublic);
            return property == null ? null : property.GetValue(null, null) as string;
        }
    }
}
