using Jallavik.Cms.Common;
using Jallavik.Cms.Framework;

namespace Jallavik.Cms.ToDo
{

    /// <summary>Contract defining CRUD behavior for TODO List</summary>
    [System.ServiceModel.ServiceContract]
    public interface ITodoList : Cms.ICmsObject
    {
        [System.ServiceModel.OperationContract(Action = "Add")]
        TodoListData Add(TodoListData todoItem);

        /// <summary>
        /// Saves changes to a list and returns it.
        /// </summary>
        [System.ServiceModel.OperationContract(Action = "Update")]
        TodoListData Update(TodoListData todoItem);

        /// <summary>
        /// Deletes the list with the given id.
        /// </summary>
        [System.ServiceModel.OperationContract(Action = "Delete")]
        void Delete(long id);

        /// <summary>
        /// Returns the list with the given id.
        /// </summary>
        [System.ServiceModel.OperationContract(Action = "GetItem")]
        TodoListData GetItem(long id);

        [System.ServiceModel.OperationContract(Action = "GetList")]
        System.Collections.Generic.List<TodoListData> GetList(Criteria<TodoListProperty> criteria);
    }
}
