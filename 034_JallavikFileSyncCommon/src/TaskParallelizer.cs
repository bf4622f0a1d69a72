/*
 * Runs actions on tasks scheduled through PriorityScheduler.Lowest, either blocking until they
 * finish or handing the started tasks back to the caller. Each method logs through DebugWriter on
 * entry and marks completion in a finally block, and the blocking variants and ExecuteWithoutWait
 * increment the JallavikWinServicePerfCounters thread counter for each task they start.
 * Configuration switches in CommonConfig can make the work run inline on the calling thread in
 * list order instead; followConfigRule lets callers of the parallel methods ignore that switch.
 * Failures of waited tasks are written to ConsoleWriter and rethrown as a flattened
 * AggregateException.
 */
using System;
using System.Collections.Generic;
using System.Threading.Tasks;
using System.Threading;
using Jallavik.FileSync.Common;
using Jallavik.Sync.Framework;

namespace Jallavik.FileSync.Common
{
    public static class TaskParallelizer
    {
        public static void ExecuteWithWait(Action action, TaskCreationOptions options)
        {
            DebugWriter.WriteLine(DebugLogLevels._PARALLEL, string.Format("Executing for: {0}", action.Method.Name));

            try
            {
                // With DisableTaskExecutionOnNewThread set, the action runs on the calling thread
                // and its exceptions propagate unwrapped.
                if (CommonConfig.DisableTaskExecutionOnNewThread())
                {
                    DebugWriter.WriteLine(DebugLogLevels._PARALLEL, "Work will be executed in sequence.");
                    action();
                }
                else
                {
                    var cancellationTokenSource = new CancellationTokenSource();
                    // PriorityScheduler.Lowest is passed as the scheduler for every task this
                    // class starts.
                    using (var actionTask = Task.Factory.StartNew(action, cancellationTokenSource.Token, options, PriorityScheduler.Lowest))
                    {

                        // Counts the started task; the matching decrement follows a successful
                        // Wait.
                        JallavikWinServicePerfCounters.Default.IncrementNumberOfThreadsCreatedCounter();

                        try
                        {
                            actionTask.Wait();
                            JallavikWinServicePerfCounters.Default.DecrementNumberOfThreadsCreatedCounter();
                        }
                        catch (AggregateException e)
                        {
                            ConsoleWriter.WriteLine(e);
                            // Flatten merges nested AggregateExceptions into one level before
                            // rethrowing to the caller.
                            throw e.Flatten();
                        }
                    }
                }
            }
            finally
            {
                DebugWriter.MarkMethodCompletion(DebugLogLevels._PARALLEL);
            }
        }

        /// <summary>
        /// Ignores the configuration switches and always starts a task; the caller owns waiting on
        /// and disposing the returned task. The completion log in finally is written as soon as the
        /// task has been started, not when it finishes.
        /// </summary>
        public static Task ExecuteWithoutWait(Action action, TaskCreationOptions options)
        {
            DebugWriter.WriteLine(DebugLogLevels._PARALLEL, string.Format("Executing for: {0}", action.Method.Name));

            try
            {
                {
                    var cancellationTokenSource = new CancellationTokenSource();
                    var actionTask = Task.Factory.StartNew(action, cancellationTokenSource.Token, options, PriorityScheduler.Lowest);

                    JallavikWinServicePerfCounters.Default.IncrementNumberOfThreadsCreatedCounter();

                    return actionTask;
                }
            }
            finally
            {
                DebugWriter.MarkMethodCompletion(DebugLogLevels._PARALLEL);
            }
        }

        /// <summary>
        /// Both tasks start before either is awaited, so they overlap. If action1 faults, action2
        /// is waited on before the exception from action1 propagates.
        /// </summary>
        public static void ExecuteInParallel(Action action1, Action action2, TaskCreationOptions options = TaskCreationOptions.None, bool followConfigRule = true)
        {
            DebugWriter.WriteLine(DebugLogLevels._PARALLEL, string.Format("Executing for: {0} and {1}", action1.Method.Name, action2.Method.Name));
            
            try
            {
                // This switch is DisableTaskParallelization, not the single-task switch used by
                // ExecuteWithWait; passing followConfigRule false always runs on tasks. In
                // sequential mode an exception from action1 stops action2 from running.
                if (followConfigRule && CommonConfig.DisableTaskParallelization())
                {
                    DebugWriter.WriteLine(DebugLogLevels._PARALLEL, "Work will be executed in sequence.");
                    action1();
                    action2();
                }
                else
                {
                    var cancellationTokenSource1 = new CancellationTokenSource();
                    // Both tasks are started before either Wait, and the nested using blocks
                    // dispose them only after both have been waited on or an exception leaves.
                    using (var actionTask1 = Task.Factory.StartNew(action1, cancellationTokenSource1.Token, options, PriorityScheduler.Lowest))
                    {
                        JallavikWinServicePerfCounters.Default.IncrementNumberOfThreadsCreatedCounter();
                        var cancellationTokenSource2 = new CancellationTokenSource();
                        using (var actionTask2 = Task.Factory.StartNew(action2, cancellationTokenSource2.Token, options, PriorityScheduler.Lowest))
                        {
                            JallavikWinServicePerfCounters.Default.IncrementNumberOfThreadsCreatedCounter();
                            try
                            {
                                actionTask1.Wait();
                                JallavikWinServicePerfCounters.Default.DecrementNumberOfThreadsCreatedCounter();
                            }
                            catch (AggregateException e)
                            {
                                ConsoleWriter.WriteLine(e);
                                try
                                {
                                    // A failure of action2 here is only logged; the exception
                                    // rethrown is action1's.
                                    actionTask2.Wait();
                                }
                                catch (AggregateException e2)
                                {
                                    ConsoleWriter.WriteLine(e2);
                                }
                                throw e.Flatten();
                            }
                            try
                            {
                                actionTask2.Wait();
                                JallavikWinServicePerfCounters.Default.DecrementNumberOfThreadsCreatedCounter();
                            }
                            catch (AggregateException e)
                            {
                                ConsoleWriter.WriteLine(e);
                                throw e.Flatten();
                            }
                        }
                    }
                }
            }
            finally
            {
                DebugWriter.MarkMethodCompletion(DebugLogLevels._PARALLEL);
            }
        }

        /// <summary>
        /// Starts one task per action, then waits for them in list order.
        /// </summary>
        public static void ExecuteInParallel(List<Action> actions, TaskCreationOptions options, bool followConfigRule = true)
        {
            DebugWriter.LogExecutingMethodNames("ExecuteInParallel", actions);

            try
            {
                // Sequential mode runs the actions in list order on the calling thread; an
                // exception stops the remaining ones.
                if (followConfigRule && CommonConfig.DisableTaskParallelization())
                {
                    DebugWriter.WriteLine(DebugLogLevels._PARALLEL, "Work will be executed in sequence.");
                    for (int i = 0; i < actions.Count; i++)
                    {
                        actions[i]();
                    }
                }
                else
                {
                    List<Task> tasks = new List<Task>();

                    for (int i = 0; i < actions.Count; i++)
                    {
                        var cancellationTokenSource = new CancellationTokenSource();
                        tasks.Add(Task.Factory.StartNew(actions[i], cancellationTokenSource.Token, options, PriorityScheduler.Lowest));
                        JallavikWinServicePerfCounters.Default.IncrementNumberOfThreadsCreatedCounter();
                    }

                    // Waiting stops at the first faulted task in list order; that task is disposed
                    // and its exception rethrown, while tasks after it are neither waited on nor
                    // disposed here.
                    for (int i = 0; i < tasks.Count; i++)
                    {
                        try
                        {
                            tasks[i].Wait();
                            JallavikWinServicePerfCounters.Default.DecrementNumberOfThreadsCreatedCounter();
                        }
                        catch (AggregateException e)
                        {
                            ConsoleWriter.WriteLine(e);
                            throw e.Flatten();
                        }
                        finally
                        {
                            tasks[i].Dispose();
                        }
                    }
                }
            }
            finally
            {
                DebugWriter.MarkMethodCompletion(DebugLogLevels._PARALLEL);
            }
        }

        /// <summary>
        /// Each inner list runs as one task, its actions in order, while the groups run in
        /// parallel: [[a, b], [c]] gives two tasks, one running a then b, the other running c. In
        /// sequential mode a, b and c run in that order on the calling thread.
        /// </summary>
        public static void ExecuteInParallel(List<List<Action>> groupedActions, TaskCreationOptions options, bool followConfigRule = true)
        {
            // Logs only method entry, not the names of the grouped actions.
            DebugWriter.MarkMethodEntry(DebugLogLevels._PARALLEL);

            try
            {
                if (followConfigRule && CommonConfig.DisableTaskParallelization())
                {
                    DebugWriter.WriteLine(DebugLogLevels._PARALLEL, "Work will be executed in sequence.");
                    for (int i = 0; i < groupedActions.Count; i++)
                    {
                        for (int j = 0; j < groupedActions[i].Count; j++)
                        {
                            groupedActions[i][j]();
                        }
                    }
                }
                else
                {
                    List<Task> tasks = new List<Task>();

                    for (int i = 0; i < groupedActions.Count; i++)
                    {
                        // The group is copied so the task runs the actions present now, even if
                        // the caller changes its list before the task reaches them.
                        var actualActions = new List<Action>();
                        actualActions.AddRange(groupedActions[i]);
                        
                        var cancellationTokenSource = new CancellationTokenSource();
                        tasks.Add(Task.Factory.StartNew(() =>
                        {
                            for (int r = 0; r < actualActions.Count; r++)
                            {
                                actualActions[r]();
                            }

                        }, cancellationTokenSource.Token, options, PriorityScheduler.Lowest));
                        JallavikWinServicePerfCounters.Default.IncrementNumberOfThreadsCreatedCounter();
                    }

                    // As in the flat list overload, the first faulted group ends the waiting.
                    for (int i = 0; i < tasks.Count; i++)
                    {
                        try
                        {
                            tasks[i].Wait();
                            JallavikWinServicePerfCounters.Default.DecrementNumberOfThreadsCreatedCounter();
                        }
                        catch (AggregateException e)
                        {
                            ConsoleWriter.WriteLine(e);
                            throw e.Flatten();
                        }
                        finally
                        {
                            tasks[i].Dispose();
                        }
                    }
                }
            }
            finally
            {
                DebugWriter.MarkMethodCompletion(DebugLogLevels._PARALLEL);
            }
        }

        /// <summary>
        /// Returns null in sequential mode after both actions have run, otherwise the two started
        /// tasks, which the caller must wait on and dispose; these tasks are not added to the
        /// thread counter.
        /// </summary>
        public static List<Task> ExecuteInParallelAsync(Action action1, Action action2, TaskCreationOptions options, bool followConfigRule = true)
        {
            DebugWriter.WriteLine(DebugLogLevels._PARALLEL, string.Format("Executing for: {0} and {1}", action1.Method.Name, action2.Method.Name));
            
            try
            {
                if (followConfigRule && CommonConfig.DisableTaskParallelization())
                {
                    DebugWriter.WriteLine(DebugLogLevels._PARALLEL, "Work will be executed in sequence.");
                    action1();
                    action2();

                    return null;
                }
                else
                {
                    var asyncTasks = new List<Task>();

                    var cancellationTokenSource1 = new CancellationTokenSource();
                    asyncTasks.Add(Task.Factory.StartNew(action1, cancellationTokenSource1.Token, options, PriorityScheduler.Lowest));
                    var cancellationTokenSource2 = new CancellationTokenSource();
                    asyncTasks.Add(Task.Factory.StartNew(action2, cancellationTokenSource2.Token, options, PriorityScheduler.Lowest));

                    return asyncTasks;
                }
            }
            catch (AggregateException e)
            {
                // Catches only an AggregateException thrown synchronously inside the try; a fault
                // inside a started task is seen only when the caller waits on it.
                ConsoleWriter.WriteLine(e);
                throw e.Flatten();
            }
            finally
            {
                DebugWriter.MarkMethodCompletion(DebugLogLevels._PARALLEL);
            }
        }

        /// <summary>
        /// Same contract as the two-action overload: null after running inline, otherwise one
        /// started, uncounted task per action in list order.
        /// </summary>
        public static List<Task> ExecuteInParallelAsync(List<Action> actions, TaskCreationOptions options, bool followConfigRule = true)
        {
            DebugWriter.LogExecutingMethodNames("ExecuteInParallelAsync", actions);
            
            List<Task> asyncTasks = new List<Task>();

            try
            {
                if (followConfigRule && CommonConfig.DisableTaskParallelization())
                {
                    DebugWriter.WriteLine(DebugLogLevels._PARALLEL, "Work will be executed in sequence.");
                    for (int i = 0; i < actions.Count; i++)
                    {
                        actions[i]();
                    }

                    return null;
                }
                else
                {
                    for (int i = 0; i < actions.Count; i++)
                    {
                        var cancellationTokenSource = new CancellationTokenSource();
                        asyncTasks.Add(Task.Factory.StartNew(actions[i], cancellationTokenSource.Token, options, PriorityScheduler.Lowest));
                    }

                    return asyncTasks;
                }
            }
            catch (AggregateException e)
            {
                ConsoleWriter.WriteLine(e);
                throw e.Flatten();
            }
            finally
            {
                DebugWriter.MarkMethodCompletion(DebugLogLevels._PARALLEL);
            }
        }
    }
}
