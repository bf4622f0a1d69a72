/*
 * A dynamic property bag whose member names are lower-cased on both set and get, which makes them
 * case-insensitive. Reading a member that is unset or null yields an empty string.
 */
using System.Collections.Generic;
using System.Dynamic;

namespace Jallavik.Cms.Framework.UI.MVC
{
    [System.Serializable]
    public class SafeDynamicClass : DynamicObject
    {
        readonly IDictionary<string, object> _dictionary = new Dictionary<string,object>()
            ;

        override public bool TryGetMember(GetMemberBinder binder, out object result)
        {
            string propName = binder.Name.ToLower();
            _dictionary.TryGetValue(propName, out result);
            if (result == null)
            {
                result = string.Empty;
            }
            // Always returns true, so reading a missing member never raises a binder error.
            return true;
        }

        public override bool TrySetMember(SetMemberBinder binder, object value)
        {
            _dictionary[binder.Name.ToLower()] = value;
            return true;
        }
    }
}
