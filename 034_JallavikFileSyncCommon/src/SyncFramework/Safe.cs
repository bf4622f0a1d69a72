using System.Collections;
using System.Collections.Generic;
using System.Linq;

namespace Jallavik.Sync.Framework
{
    /// <summary>Null-safe checks of collections.</summary>
    public static class Safe
    {
        /// <summary>True when the collection is there and holds at least one item.</summary>
        public static bool List(this IEnumerable list)
        {
            if (list == null) return false;
            ICollection collection = list as ICollection;
            if (collection != null) return collection.Count > 0;
            return list.GetEnumerator().MoveNext();
        }

        /// <summary>True when the typed collection is there and holds at least one item.</summary>
        public static bool GList<T>(this IEnumerable<T> list)
        {
            return list != null && list.Any();
        }
    }
}
