/*
 * Three singleton result filters that rewrite a list of times in place, reachable only through
 * their static fields because the constructors are private. None of them reads Start or End.
 * Filter.Empty only sorts, while FirstEventFilter and LastEventFilter sort and then keep only the
 * earliest or the latest time.
 */
using System;
using System.Collections.Generic;

namespace Jallavik.FileSync.Common.Scheduler.Filters
{
    public class Filter : IResultFilter
    {
        public static IResultFilter Empty = new Filter();

        private Filter()
        {
        }

        #region IResultFilter Members

        public void FilterResultsInInterval(DateTime Start, DateTime End, List<DateTime> List)
        {
            if(List == null)
                return;
            List.Sort();
        }

        #endregion
    }

    public class FirstEventFilter : IResultFilter
    {
        public static IResultFilter Filter = new FirstEventFilter();

        private FirstEventFilter()
        {
        }

        #region IResultFilter Members

        public void FilterResultsInInterval(DateTime Start, DateTime End, List<DateTime> List)
        {
            if(List == null)
                return;
            // A null, empty or single-entry list is left untouched.
            if(List.Count < 2)
                return;
            List.Sort();
            // For [10:00, 08:00, 09:00] the sort gives [08:00, 09:00, 10:00], and removing
            // everything after index 0 leaves [08:00].
            List.RemoveRange(1, List.Count - 1);
        }

        #endregion
    }

    public class LastEventFilter : IResultFilter
    {
        public static IResultFilter Filter = new LastEventFilter();

        private LastEventFilter()
        {
        }

        #region IResultFilter Members

        public void FilterResultsInInterval(DateTime Start, DateTime End, List<DateTime> List)
        {
            if(List == null)
                return;
            if(List.Count < 2)
                return;
            List.Sort();
            // Keeping only the last sorted entry leaves [10:00] for the same example.
            List.RemoveRange(0, List.Count - 1);
        }

        #endregion
    }
}
