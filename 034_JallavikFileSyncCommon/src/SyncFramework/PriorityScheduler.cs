using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.Threading;
using System.Threading.Tasks;

namespace Jallavik.Sync.Framework
{
    /// <summary>
    /// A task scheduler whose tasks run on background threads of the given priority (as many
    /// threads as processors), so that sync work gives way to the service's other work.
    /// </summary>
    public class PriorityScheduler : TaskScheduler
    {
        public static readonly PriorityScheduler Lowest = new PriorityScheduler(ThreadPriority.Lowest);

        private readonly BlockingCollection<Task> _tasks = new BlockingCollection<Task>();
        private readonly ThreadPriority _priority;
        private readonly int _maximumConcurrencyLevel = Math.Max(1, Environment.ProcessorCount);
        private Thread[] _threads;

        public PriorityScheduler(ThreadPriority priority)
        {
            _priority = priority;
        }

        public override int MaximumConcurrencyLevel
        {
            get { return _maximumConcurrencyLevel; }
        }

        protected override IEnumerable<Task> GetScheduledTasks()
        {
            return _tasks.ToArray();
        }

        protected override void QueueTask(Task task)
        {
            _tasks.Add(task);
            if (_threads == null)
            {
                lock (_tasks)
                {
                    if (_threads == null)
                    {
                        var threads = new Thread[_maximumConcurrencyLevel];
                        for (int i = 0; i < threads.Length; i++)
                        {
                            threads[i] = new Thread(() =>
                            {
                                foreach (Task t in _tasks.GetConsumingEnumerable())
                                {
                                    TryExecuteTask(t);
                                }
                            });
                            threads[i].Name = "PriorityScheduler: " + i;
                            threads[i].Priority = _priority;
                            threads[i].IsBackground = true;
                            threads[i].Start();
                        }
                        _threads = threads;
                    }
                }
            }
        }

        protected override bool TryExecuteTaskInline(Task task, bool taskWasPreviouslyQueued)
        {
            // Only a thread of this scheduler may run a task inline, so the task keeps its priority.
            return false;
        }
    }
}
