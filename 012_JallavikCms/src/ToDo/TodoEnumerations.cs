/*
 * Enumerations for the to-do module. They hold property names for assignments, comments, items and
 * lists, two of which key the item and list search criteria, plus the priority and status values
 * an item takes.
 */
namespace Jallavik.Cms.ToDo
{
    public enum TodoAssignmentProperty
    {
        Id,
        UserId,
        UserName       
    }

    public enum TodoItemCommentProperty
    {
        Id,
        UserId,
        Username,
        Avatar,
        Timestamp,
        Message,
        TodoItemId
    }

    /// <summary>
    /// Declared low to high, so the numbers 0 to 2 rise with priority.
    /// </summary>
    public enum TodoItemPriority
    {
        Low,
        Medium,
        High
    }

    /// <summary>
    /// DueDate shares EndDate's value, so the two compare equal and ToString may print either name.
    /// </summary>
    public enum TodoItemProperty
    {
        Id,
        TaskId,
        EditorId,
        TodoListId,
        Title,
        Status,
        Priority,
        StartDate,
        EndDate,
        Description,
        AssignedTo,
        Comments,
        ObjectType,
        ObjectId,

        // The names the business objects of part 005 give these properties.
        DueDate = EndDate
    }

    /// <summary>
    /// NotStarted is 0, which is also the value of an unset field.
    /// </summary>
    public enum TodoItemStatus
    {
        NotStarted,
        InProgress,
        Completed
    }

    public enum TodoListProperty
    {
        Id,
        Name,
        ObjectType,
        ObjectId
    }

}
