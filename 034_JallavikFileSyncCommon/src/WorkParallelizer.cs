namespace Jallavik.FileSync.Common
{
    using System;
    using System.Collections.Generic;
    using System.Threading;

    /// <summary>
    /// Static utility class that depicts that parallel processing of work is possible.
    /// </summary>
    public static class WorkParallelizer
    {
        /// <summary>
        /// Executes the with wait.
        /// </summary>
        /// <param name="action">The action that is the subject of parallelization task.</param>
        /// <param name="priority">The priority.</param>
        public static void ExecuteWithWait(Action action, ThreadPriority priority = ThreadPriority.BelowNormal)
        {
            DebugWriter.WriteLine("parallel", $"Executing for: {action.Method.Name}", true);

            try
            {
                // This switch is a separate config setting from DisableTaskParallelization and is
                // the only one this method checks.
                if (CommonConfig.DisableTaskExecutionOnNewThread())
                {
                    DebugWriter.WriteLine("parallel", "Work will be executed in sequence.");

                    // This is sequence execution, no need to call .Join().
                    action.Invoke();
                    return;
                }

                // Let us invoke an action using user provided lambda method using Thread.
                var thread1 = new Thread(action.Invoke);
                thread1.Priority = priority;
                // As a background thread it will not keep the process alive at shutdown.
                thread1.IsBackground = true;
                thread1.Start();
                JallavikWinServicePerfCounters.Default.IncrementNumberOfThreadsCreatedCounter();

                try
                {
                    // Join blocks the caller, so the net effect is running the action at the given
                    // priority on another thread.
                    thread1.Join();
                    // The counter is only decremented after a successful Join, so it stays raised
                    // when Join throws.
                    JallavikWinServicePerfCounters.Default.DecrementNumberOfThreadsCreatedCounter();
                }
                catch (Exception ex)
                {
                    ConsoleWriter.WriteLine(ex);
                    throw;
                }
            }
            finally
            {
                DebugWriter.MarkMethodCompletion("parallel");
            }
        }

        /// <summary>
        /// Executes the without wait.
        /// </summary>
        /// <param name="action">The action that is the subject of parallelization task.</param>
        /// <param name="priority">The priority.</param>
        public static void ExecuteWithoutWait(Action action, ThreadPriority priority = ThreadPriority.BelowNormal)
        {
            // The thread is not tracked after it starts, so nothing here decrements the thread
            // counter for it.
            DebugWriter.WriteLine("parallel", $"Executing for: {action.Method.Name}", true);

            try
            {
                // Let us invoke an action using user provided lambda method using Thread
                // This way the current thread will not wait until the lambda expression returns.
                var thread1 = new Thread(action.Invoke) { Priority = priority, IsBackground = true };
                thread1.Start();
                JallavikWinServicePerfCounters.Default.IncrementNumberOfThreadsCreatedCounter();
            }
            finally
            {
                DebugWriter.MarkMethodCompletion("parallel");
            }
        }

        /// <summary>
        /// Executes the in parallel.
        /// </summary>
        /// <param name="action1">The action1.</param>
        /// <param name="action2">The action2.</param>
        /// <param name="priority">The priority.</param>
        /// <param name="followConfigRule">if set to <c>true</c> [follow config rule].</param>
        public static void ExecuteInParallel(
            Action action1,
            Action action2,
            ThreadPriority priority = ThreadPriority.BelowNormal,
            bool followConfigRule = true)
        {
            DebugWriter.WriteLine("parallel", $"Executing for: {action1.Method.Name} and {action2.Method.Name}", true);

            try
            {
                // Passing followConfigRule as false forces threads even when parallelization is
                // turned off in config.
                if (followConfigRule && CommonConfig.DisableTaskParallelization())
                {
                    DebugWriter.WriteLine("parallel", "Work will be executed in sequence.");
                    // In sequential mode an exception from action1 stops action2 from running,
                    // unlike the threaded path.
                    action1.Invoke();
                    action2.Invoke();
                    return;
                }

                // Let us invoke an action using user provided lambda method and execute them both concurrently using Thread.
                var thread1 = new Thread(action1.Invoke);
                thread1.Priority = priority;
                thread1.IsBackground = true;
                thread1.Start();
                JallavikWinServicePerfCounters.Default.IncrementNumberOfThreadsCreatedCounter();

                var thread2 = new Thread(action2.Invoke);
                thread2.Priority = priority;
                thread2.IsBackground = true;
                thread2.Start();
                JallavikWinServicePerfCounters.Default.IncrementNumberOfThreadsCreatedCounter();

                // Wait for the first thread to finish.
                try
                {
                    // Both threads are started before either Join, so the two actions overlap; the
                    // joins only decide when this method returns.
                    thread1.Join();
                    JallavikWinServicePerfCounters.Default.DecrementNumberOfThreadsCreatedCounter();
                }
                catch (Exception ex)
                {
                    ConsoleWriter.WriteLine(ex);
                    throw;
                }

                // Wait for the second thread to finish.
                try
                {
                    thread2.Join();
                    JallavikWinServicePerfCounters.Default.DecrementNumberOfThreadsCreatedCounter();
                }
                catch (Exception ex)
                {
                    ConsoleWriter.WriteLine(ex);
                    throw;
                }
            }
            finally
            {
                DebugWriter.MarkMethodCompletion("parallel");
            }
        }

        /// <summary>
        /// Executes the in parallel.
        /// </summary>
        /// <param name="actions">The actions.</param>
        /// <param name="priority">The priority.</param>
        /// <param name="followConfigRule">if set to <c>true</c> [follow config rule].</param>
        public static void ExecuteInParallel(
            List<Action> actions,
            ThreadPriority priority = ThreadPriority.BelowNormal,
            bool followConfigRule = true)
        {
            // The actions list is read before any null check, so a null list throws here.
            DebugWriter.LogExecutingMethodNames("ExecuteInParallel", actions);

            try
            {
                if (followConfigRule && CommonConfig.DisableTaskParallelization())
                {
                    DebugWriter.WriteLine("parallel", "Work will be executed in sequence.");

                    for (int i = 0; i < actions.Count; i++)
                    {
                        actions[i].Invoke();
                    }
                    return;
                }

                var startedThreads = new List<Thread>();
                // One thread is created per action with no limit, so a large list means a large
                // number of threads.
                for (int i = 0; i < actions.Count; i++)
                {
                    // Let us invoke an action using user provided lambda method and execute them both concurrently using Thread.
                    var thread = new Thread(actions[i].Invoke);
                    thread.Priority = priority;
                    thread.IsBackground = true;
                    thread.Start();
                    startedThreads.Add(thread);
                    JallavikWinServicePerfCounters.Default.IncrementNumberOfThreadsCreatedCounter();
                }

                // Joining in start order still waits for every thread, since the method only
                // returns once the last Join is done.
                for (int i = 0; i < startedThreads.Count; i++)
                {
                    // Wait for the each thread to finish.
                    try
                    {
                        startedThreads[i].Join();

                        JallavikWinServicePerfCounters.Default.DecrementNumberOfThreadsCreatedCounter();
                    }
                    catch (Exception ex)
                    {
                        ConsoleWriter.WriteLine(ex);
                        throw;
                    }
                }
            }
            finally
            {
                DebugWriter.MarkMethodCompletion("parallel");
            }
        }

        /// <summary>
        /// Executes the in parallel.
        /// </summary>
        /// <param name="groupedActions">The actions.</param>
        /// <param name="priority">The priority.</param>
        /// <param name="followConfigRule">if set to <c>true</c> [follow config rule].</param>
        public static void ExecuteInParallel(
            List<List<Action>> groupedActions,
            ThreadPriority priority = ThreadPriority.BelowNormal,
            bool followConfigRule = true)
        {
            DebugWriter.MarkMethodEntry("parallel");

            try
            {
                if (followConfigRule && CommonConfig.DisableTaskParallelization())
                {
                    DebugWriter.WriteLine("parallel", "Work will be executed in sequence.");

                    for (int i = 0; i < groupedActions.Count; i++)
                    {
                        for (int j = 0; j < groupedActions[i].Count; j++)
                        {
                            groupedActions[i][j].Invoke();
                        }
                    }

                    return;
                }

                var startedThreads = new List<Thread>();

                for (int sliceIndex = 0; sliceIndex < groupedActions.Count; sliceIndex++)
                {
                    // The slice is copied before the closure captures it, so changes the caller
                    // makes to groupedActions after this point do not reach the running thread.
                    var actualActions = new List<Action>();
                    actualActions.AddRange(groupedActions[sliceIndex]);

                    // Let us invoke an action using user provided lambda method and execute them both concurrently using Thread.
                    var thread = new Thread(
                        () =>
                        {
                            // Actions in one slice run in order on one thread; an exception stops
                            // the rest of that slice.
                            for (int action = 0; action < actualActions.Count; action++)
                            {
                                actualActions[action].Invoke();
                            }
                        });

                    // The thread is added to the list before Start, so a failed Start still leaves
                    // it in the list to be joined.
                    startedThreads.Add(thread);

                    thread.Priority = priority;
                    thread.IsBackground = true;
                    thread.Start();
                    JallavikWinServicePerfCounters.Default.IncrementNumberOfThreadsCreatedCounter();
                }

                for (int i = 0; i < startedThreads.Count; i++)
                {
                    // Wait for the each thread to finish.
                    try
                    {
                        startedThreads[i].Join();
                        JallavikWinServicePerfCounters.Default.DecrementNumberOfThreadsCreatedCounter();
                    }
                    catch (Exception ex)
                    {
                        ConsoleWriter.WriteLine(ex);
                        throw;
                    }
                }
            }
            finally
            {
                DebugWriter.MarkMethodCompletion("parallel");
            }
        }

        /// <summary>
        /// Executes the in parallel async.
        /// </summary>
        /// <param name="action1">The action1.</param>
        /// <param name="action2">The action2.</param>
        /// <param name="priority">The priority.</param>
        /// <param name="followConfigRule">if set to <c>true</c> [follow config rule].</param>
        public static void ExecuteInParallelAsync(
            Action action1,
            Action action2,
            ThreadPriority priority = ThreadPriority.BelowNormal,
            bool followConfigRule = true)
        {
            DebugWriter.WriteLine("parallel", $"Executing for: {action1.Method.Name} and {action2.Method.Name}", true);

            try
            {
                // In sequential mode both actions run before return, so the call is not
                // asynchronous in that case.
                if (followConfigRule && CommonConfig.DisableTaskParallelization())
                {
                    DebugWriter.WriteLine("parallel", "Work will be executed in sequence.");
                    action1.Invoke();
                    action2.Invoke();
                    return;
                }

                // Let us invoke an action using user provided lambda method and execute them both concurrently using Thread.
                var thread1 = new Thread(action1.Invoke) { Priority = priority, IsBackground = true };
                thread1.Start();
                JallavikWinServicePerfCounters.Default.IncrementNumberOfThreadsCreatedCounter();

                var thread2 = new Thread(action2.Invoke) { Priority = priority, IsBackground = true };
                thread2.Start();
                JallavikWinServicePerfCounters.Default.IncrementNumberOfThreadsCreatedCounter();
            }
            catch (Exception ex)
            {
                ConsoleWriter.WriteLine(ex);
                throw;
            }
            finally
            {
                DebugWriter.MarkMethodCompletion("parallel");
            }
        }

        /// <summary>
        /// Executes the in parallel async.
        /// </summary>
        /// <param name="actions">The actions.</param>
        /// <param name="priority">The priority.</param>
        /// <param name="followConfigRule">if set to <c>true</c> [follow config rule].</param>
        /// <returns>The list of Thread instances corresponding the number of actions.</returns>
        public static List<Thread> ExecuteInParallelAsync(
            List<Action> actions,
            ThreadPriority priority = ThreadPriority.BelowNormal,
            bool followConfigRule = true)
        {
            DebugWriter.LogExecutingMethodNames("ExecuteInParallelAsync", actions);

            var startedThreads = new List<Thread>();

            try
            {
                if (followConfigRule && CommonConfig.DisableTaskParallelization())
                {
                    DebugWriter.WriteLine("parallel", "Work will be executed in sequence.");

                    for (int i = 0; i < actions.Count; i++)
                    {
                        actions[i].Invoke();
                    }

                    // Callers get null in sequential mode and a list of threads otherwise, so they
                    // must handle both.
                    return null;
                }

                for (int i = 0; i < actions.Count; i++)
                {
                    // Let us invoke an action using user provided lambda method and execute them both concurrently using Thread.
                    var thread = new Thread(actions[i].Invoke)
                    {
                        Priority = priority,
                        IsBackground = true
                    };

                    // Threads are returned unjoined; the caller owns joining them and decrementing
                    // the thread counter.
                    startedThreads.Add(thread);

                    thread.Start();
                    JallavikWinServicePerfCounters.Default.IncrementNumberOfThreadsCreatedCounter();
                }

                return startedThreads;
            }
            catch (Exception ex)
            {
                ConsoleWriter.WriteLine(ex);
                throw;
            }
            finally
            {
                DebugWriter.MarkMethodCompletion("parallel");
            }
        }
    }
}
