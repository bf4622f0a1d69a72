/*
 * Turns any non-null object into a dynamic ExpandoObject. An existing ExpandoObject is returned
 * unchanged. A NameValueCollection or a subclass gives one entry per key, and any other object
 * gives one entry per public property, named after that property.
 */
using System;
using System.Dynamic;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.Linq;
namespace Jallavik.Cms.Framework.UI.MVC
{
    public static class DynamicExtensions
    {
        /// <summary>
        /// Copies the public properties of an object, or the entries of a NameValueCollection, into an ExpandoObject.
        /// </summary>
        /// <param name="o"></param>
        /// <returns></returns>
        public static object ToExpando(this object o)
        {
            if (o == null)
                throw new ArgumentNullException("o", "Invalid argument, object cannot be null.");

            var result = new ExpandoObject();
            var d = result as IDictionary<string, object>;

            if (o is ExpandoObject)
                return o;




            if (o.GetType() == typeof(NameValueCollection) || o.GetType().IsSubclassOf(typeof(NameValueCollection)))
            {
                var nv = (NameValueCollection)o;
                // Each key's value comes from the indexer, so a multi-valued key is stored as one
                // comma-joined string.
                nv.Cast<string>().Select(key => new KeyValuePair<string, object>(key, nv[key])).ToList().ForEach(i => d.Add(i));
            }
            else
            {
                var props = o.GetType().GetProperties();
                foreach (var item in props)
                {
                    // GetValue is called with no index arguments, so a type that declares an
                    // indexer property makes this call throw.
                    d.Add(item.Name, item.GetValue(o, null));
                }
            }

            return result;
        }

    }

}
