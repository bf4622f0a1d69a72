using Jallavik.Cms;
using Jallavik.Cms.Exceptions;

namespace Jallavik.Cms.Extensibility
{
    /// <summary>
    /// After-hooks for tasks. These run after the store is changed.
    /// </summary>
    public abstract class TaskStrategy : StrategyBase
    {
        /// <summary>
        /// No state is needed.
        /// </summary>
        public TaskStrategy()
        {
        }

        /// <summary>
        /// Occurs after task has been deleted.
        /// </summary>
        /// <param name="id">The task id.</param>
        public virtual void OnAfterDeleteTask(long id, CmsEventArgs eventArgs)
        { }

        /// <summary>
        /// Occurs after Task is updated with new taskData
        /// </summary>
        /// <param name="taskData">The Task data.</param>
        public virtual void OnAfterUpdateTask(TaskData taskData, CmsEventArgs eventArgs)
        { }
    }
}
