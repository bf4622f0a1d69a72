// Stand-in for Microsoft.Practices.EnterpriseLibrary.Common (Enterprise Library): loads a string
// from a generated resource class, as the Validation block's message templates need.
using System;
using System.Reflection;
using System.Resources;

namespace Microsoft.Practices.EnterpriseLibrary.Common
{
    /// <summary>Reads named strings from resource classes.</summary>
    public static class ResourceStringLoader
    {
        /// <summary>
        /// Reads the string named <paramref name="resourceName"/> from the resource class
        /// <paramref name="resourceType"/>: its static property of that name, else its ResourceManager.
        /// Gives null when the type or the name is missing.
        /// </summary>
        public static string LoadString(Type resourceType, string resourceName)
        {
            if (resourceType == null || string.IsNullOrEmpty(resourceName)) return null;
            const BindingFlags flags = BindingFlags.Static | BindingFlags.Public | BindingFlags.NonPublic;
            PropertyInfo property = resourceType.GetProperty(resourceName, flags);
            if (property != null && property.PropertyType == typeof(string))
            {
                return (string)property.GetValue(null, null);
            }
            PropertyInfo managerProperty = resourceType.GetProperty("ResourceManager", flags);
            ResourceManager manager = managerProperty == null ? null : managerProperty.GetValue(null, null) as ResourceManager;
            return manager == null ? null : manager.GetString(resourceName);
        }
    }
}
