namespace Jallavik.Cms.Extensibility
{
    using Jallavik.Cms;

    /// <summary>
    /// This extensibility class ensures that the cache of TaskCategories is cleared out upon add/update/delete operations on a TaskCategory.
    /// </summary>
    public class CmsTaskCategoryStrategy : TaskCategoryStrategy
    {
        /// <summary>
        /// TaskCategoryStrategy.OnAfterDeleteTaskCategory
        /// </summary>
        /// <param name="id">long</param>
        /// <param name="eventArgs">CmsEventArgs</param>
        public override void OnAfterDeleteTaskCategory(long id, CmsEventArgs eventArgs)
        {
            // The base handler runs before the cached category for this id is dropped.
            base.OnAfterDeleteTaskCategory(id, eventArgs);
            // The key prefix and id must match the key the category was cached under, or the old
            // entry stays.
            Context.Cache.Invalidate("taskCategory:" + id);
        }

        /// <summary>
        /// TaskCategoryStrategy.OnAfterUpdateTaskCategory
        /// </summary>
        /// <param name="taskCategoryData">TaskCategoryData</param>
        /// <param name="eventArgs">CmsEventArgs</param>
        public override void OnAfterUpdateTaskCategory(TaskCategoryData taskCategoryData, CmsEventArgs eventArgs)
        {
            // Adds and edits both land here, so this category's key is cleared on every save.
            base.OnAfterUpdateTaskCategory(taskCategoryData, eventArgs);
            Context.Cache.Invalidate("taskCategory:" + taskCategoryData.Id);
        }
    }
}
