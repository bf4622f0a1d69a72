using Jallavik.Cms.Common;
using Jallavik.Cms.Framework;

namespace Jallavik.Cms.ToDo
{

    /// <summary>Contract defining CRUD behavior for TODO items.</summary>
    /// <ForEachOperation PluralIndicator="Items"/>
    /// <ReferencedLookups>
    ///    <Reference Name="Find" ObjectClass="Content" ObjectProperty="ID" LookupArgumentType="Int64" LookupArgumentTypeIsPrimitive="true" LookupReturnType="ContentData" LookupMatchProperty="Id"/>
    ///    <Reference Name="Find" ObjectClass="Library" ObjectProperty="ID" LookupArgumentType="Int64" LookupArgumentTypeIsPrimitive="true" LookupReturnType="LibraryData" LookupMatchProperty="Id"/>
    ///    <Reference Name="Find_Comment" ObjectClass="TodoItemComment" ObjectProperty="ID" LookupArgumentType="Int64" LookupArgumentTypeIsPrimitive="true" LookupReturnType="TodoItemCommentData" LookupMatchProperty="Id"/>
    ///    <Reference Name="Find_TodoList" ObjectClass="TodoList" ObjectProperty="ID" LookupArgumentType="Int64" LookupArgumentTypeIsPrimitive="true" LookupReturnType="TodoListData" LookupMatchProperty="Id"/>
    /// </ReferencedLookups>
    [System.ServiceModel.ServiceContract]
    public interface ITodoItem : Cms.ICmsObject
    {
        [System.ServiceModel.OperationContract(Action = "Add")]
        TodoItemData Add(TodoItemData todoItem);

        /// <summary>
        /// Saves changes to an existing item and returns it.
        /// </summary>
        [System.ServiceModel.OperationContract(Action = "Update")]
        TodoItemData Update(TodoItemData todoItem);

        /// <summary>
        /// Deletes the item with the given id.
        /// </summary>
        [System.ServiceModel.OperationContract(Action = "Delete")]
        void Delete(long id);

        /// <summary>
        /// Returns the item with the given id.
        /// </summary>
        [System.ServiceModel.OperationContract(Action = "GetItem")] 
        TodoItemData GetItem(long id);

        [System.ServiceModel.OperationContract(Action = "GetList")]
        System.Collections.Generic.List<TodoItemData> GetList(Criteria<TodoItemProperty> criteria);
    }
}
