namespace Jallavik.Cms.Extensibility
{
    using Jallavik.Cms;
    using Jallavik.Cms.ToDo;

    /// <summary>
    /// This extensibility class ensures that the cache of TodoLists is cleared out upon add/update/delete operations on a TodoList.
    /// </summary>
    public class CmsTodoListStrategy : TodoListStrategy
    {
        /// <summary>
        /// TodoListStrategy.OnAfterDeleteTodoList
        /// </summary>
        /// <param name="id">long</param>
        /// <param name="eventArgs">CmsEventArgs</param>
        public override void OnAfterDeleteTodoList(long id, CmsEventArgs eventArgs)
        {
            // The base handler runs before the cached list for this id is dropped.
            base.OnAfterDeleteTodoList(id, eventArgs);
            // The key prefix and id must match the key the list was cached under, or the old entry
            // stays.
            Context.Cache.Invalidate("todoList:" + id);
        }

        /// <summary>
        /// TodoListStrategy.OnAfterUpdateTodoList
        /// </summary>
        /// <param name="todoList">TodoListData</param>
        /// <param name="eventArgs">CmsEventArgs</param>
        public override void OnAfterUpdateTodoList(TodoListData todoList, CmsEventArgs eventArgs)
        {
            // Adds and edits both land here, so this list's key is cleared on every save.
            base.OnAfterUpdateTodoList(todoList, eventArgs);
            Context.Cache.Invalidate("todoList:" + todoList.Id);
        }
    }
}
