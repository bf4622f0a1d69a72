namespace Jallavik.FileSync.Common
{
    using System.Collections;
    using System.Collections.Generic;
    using System.Threading;
    using System.Threading.Tasks;

    /// <summary>
    /// Static class that is geared to execute for loop operation in parallel.
    /// </summary>
    public static class ForLoopParallelizer
    {
        /// <summary>
        /// Executes in parallel.
        /// </summary>
        /// <typeparam name="T">A generic type.</typeparam>
        /// <param name="collection">The collection that is of type List(*).</param>
        /// <param name="work">The work.</param>
        public static void ExecuteInParallel<T>(this ICollection collection, System.Action<T> work)
            where T : class
        {
            // The items are cut into one slice per configured thread, then handed to
            // WorkParallelizer with followConfigRule false, so each slice gets its own thread even
            // when parallelization is turned off in config.
            List<List<System.Action>> actions = ForLoopParallelizer.HandleForLoopWork<T>(collection, work);
            WorkParallelizer.ExecuteInParallel(actions, ThreadPriority.BelowNormal, false);
        }

        /// <summary>
        /// Builds exactly MaxNumberOfParallelThreads lists of actions, some of which may be empty.
        /// </summary>
        private static List<List<System.Action>> HandleForLoopWork<T>(ICollection collection, System.Action<T> work) where T : class
        {
            int maxThreads = CommonConfig.MaxNumberOfParallelThreads();
            // Integer division: with 10 items and 4 threads each slice takes 2 items, and the last
            // slice also takes the remainder, ending with 4 items.
            int currentSliceElementCount = collection.Count / maxThreads;

            // Now, let us initialize the execution containers.
            var actions = new List<List<System.Action>>();
            for (int sliceCounter = 0; sliceCounter < maxThreads; sliceCounter++)
            {
                actions.Add(new List<System.Action>());
            }

            int actionBlockIndex = 0;
            int numberOfElementsAdded = 0;
            // Every item is cast to T as it is read, so an element of another type throws
            // InvalidCastException here.
            foreach (T item in collection)
            {
                // Each pass of the loop gets a fresh item variable, so every lambda holds its own
                // element.
                actions[actionBlockIndex].Add(() => work.Invoke(item));

                numberOfElementsAdded++;

                // When Count is less than maxThreads the slice size is 0; this test is then never
                // true and every item goes into the first slice.
                if (numberOfElementsAdded == currentSliceElementCount)
                {
                    // The last slice is never closed, so any leftover items stay in it.
                    if (actionBlockIndex < actions.Count - 1)
                    {
                        numberOfElementsAdded = 0;
                        actionBlockIndex++;
                    }
                }
            }

            return actions;
        }

        /// <summary>
        /// Executes in parallel.
        /// </summary>
        /// <typeparam name="T">A generic type.</typeparam>
        /// <param name="options">The options.</param>
        /// <param name="collection">The collection.</param>
        /// <param name="work">The work.</param>
        public static void ExecuteInParallel<T>(TaskCreationOptions options, ICollection collection, System.Action<T> work) where T : class
        {
            // Uses the same slicing as the thread version, but runs the slices through
            // TaskParallelizer with the given task options.
            List<List<System.Action>> actions = ForLoopParallelizer.HandleForLoopWork<T>(collection, work);
            TaskParallelizer.ExecuteInParallel(actions, options, false);
        }
    }
}
