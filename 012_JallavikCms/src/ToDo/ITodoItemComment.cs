using Jallavik.Cms.Common;
using Jallavik.Cms.Framework;

namespace Jallavik.Cms.ToDo
{

    /// <summary>Contract defining CRUD behavior for TODO item comments.</summary>
    /// <ForEachOperation PluralIndicator="Comments"/>
    /// <ReferencedLookups>
    ///    <Reference Name="Find" ObjectClass="Content" ObjectProperty="ID" LookupArgumentType="Int64" LookupArgumentTypeIsPrimitive="true" LookupReturnType="ContentData" LookupMatchProperty="Id"/>
    ///    <Reference Name="Find" ObjectClass="TodoItem" ObjectProperty="ID" LookupArgumentType="Int64" LookupArgumentTypeIsPrimitive="true" LookupReturnType="TodoItemData" LookupMatchProperty="Id"/>
    /// </ReferencedLookups>
    [System.ServiceModel.ServiceContract]
    public interface ITodoItemComment : Cms.ICmsObject
    {
        [System.ServiceModel.OperationContract(Action = "Add")]
        TodoItemCommentData Add(TodoItemCommentData todoItemComment);

        /// <summary>
        /// Saves changes to an existing comment and returns it.
        /// </summary>
        [System.ServiceModel.OperationContract(Action = "Update")]
        TodoItemCommentData Update(TodoItemCommentData todoItemComment);

        /// <summary>
        /// Deletes the comment with the given id.
        /// </summary>
        [System.ServiceModel.OperationContract(Action = "Delete")]
        void Delete(long id);

        /// <summary>
        /// Returns the comment with the given id.
        /// </summary>
        [System.ServiceModel.OperationContract(Action = "GetItem")]
        TodoItemCommentData GetItem(long id);

        /// <summary>
        /// Unlike the item and list contracts, comments take a dedicated criteria type.
        /// </summary>
        [System.ServiceModel.OperationContract(Action = "GetList")]
        System.Collections.Generic.List<TodoItemCommentData> GetList(TodoItemCommentCriteria criteria);
    }
}
