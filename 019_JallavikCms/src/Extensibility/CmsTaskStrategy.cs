namespace Jallavik.Cms.Extensibility
{
    using Jallavik.Cms;

    /// <summary>
    /// This extensibility class ensures that the Typed TaskData cache is cleared out upon add/update/delete operations on a Task.
    /// </summary>
    public class CmsTaskStrategy : TaskStrategy
    {
        /// <summary>
        /// The TaskStrategy.OnAfterDeleteTask
        /// </summary>
        /// <param name="id">long</param>
        /// <param name="eventArgs">CmsEventArgs</param>
        public override void OnAfterDeleteTask(long id, CmsEventArgs eventArgs)
        {
            // The base handler runs before the cached task for this id is dropped.
            base.OnAfterDeleteTask(id, eventArgs);
            // The key prefix and id must match the key the task was cached under, or the old entry
            // stays.
            Context.Cache.Invalidate("task:" + id);
        }

        /// <summary>
        /// TaskStrategy.OnAfterUpdateTask
        /// </summary>
        /// <param name="taskData">TaskData</param>
        /// <param name="eventArgs">CmsEventArgs</param>
        public override void OnAfterUpdateTask(TaskData taskData, CmsEventArgs eventArgs)
        {
            base.OnAfterUpdateTask(taskData, eventArgs);
            // The task id comes from TaskID, which must be the same value the delete handler
            // receives.
            Context.Cache.Invalidate("task:" + taskData.TaskID);
        }
    }
}
