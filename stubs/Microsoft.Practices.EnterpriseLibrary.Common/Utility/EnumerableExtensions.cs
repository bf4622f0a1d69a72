// Stand-in for Microsoft.Practices.EnterpriseLibrary.Common (Enterprise Library): the enumerable
// helpers that the parts call, written from their callers.
using System;
using System.Collections.Generic;

namespace Microsoft.Practices.EnterpriseLibrary.Common.Utility
{
    /// <summary>Extension methods over sequences.</summary>
    public static class EnumerableExtensions
    {
        /// <summary>Runs the action on every item of the sequence, in order.</summary>
        public static void ForEach<T>(this IEnumerable<T> sequence, Action<T> action)
        {
            if (sequence == null) throw new ArgumentNullException("sequence");
            if (action == null) throw new ArgumentNullException("action");
            foreach (T item in sequence)
            {
                action(item);
            }
        }
    }
}
