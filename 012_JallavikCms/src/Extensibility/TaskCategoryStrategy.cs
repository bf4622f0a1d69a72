using Jallavik.Cms;
using Jallavik.Cms.Exceptions;

namespace Jallavik.Cms.Extensibility
{
    /// <summary>
    /// After-hooks for task categories. A delete passes only the id.
    /// </summary>
    public abstract class TaskCategoryStrategy : StrategyBase
    {
        /// <summary>
        /// No state is needed.
        /// </summary>
        public TaskCategoryStrategy()
        {
        }

        /// <summary>
        /// Occurs after taskCategory has been deleted.
        /// </summary>
        /// <param name="id">The taskCategory id.</param>
        public virtual void OnAfterDeleteTaskCategory(long id, CmsEventArgs eventArgs)
        { }

        /// <summary>
        /// Occurs after TaskCategory is updated with new taskCategoryData
        /// </summary>
        /// <param name="taskCategoryData">The TaskCategory data.</param>
        public virtual void OnAfterUpdateTaskCategory(TaskCategoryData taskCategoryData, CmsEventArgs eventArgs)
        { }
    }
}
