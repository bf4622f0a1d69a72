using System;
using System.Collections.Generic;
using Microsoft.Practices.EnterpriseLibrary.Validation.Validators;

namespace Jallavik.Cms.ToDo
{
    /// <summary>
    /// This class encapsulates the information about a TODO item.
    /// </summary>
    [Serializable()]
    public class TodoItemData : CmsData<TodoItemData>
    {
        private long _todoListId;
        private long _editorId; // The user who last modified this TODO item
        private string _description;
        private string _title;
        /// <summary>
        /// Status and Priority hold the enum value 0 until they are assigned.
        /// </summary>
        private TodoItemStatus _status;
        private TodoItemPriority _priority;
        private DateTime _startDate;
        /// <summary>
        /// StartDate and DueDate are DateTime.MinValue until set. Nothing here checks how the two
        /// dates relate to each other.
        /// </summary>
        private DateTime _dueDate;
        /// <summary>
        /// Both lists start empty so a new item can be added to straight away. The setters and the
        /// constructor store whatever list they are given, including null, without copying it.
        /// </summary>
        private List<TodoAssignmentData> _assignedTo = new List<TodoAssignmentData>();
        private List<TodoItemCommentData> _comments = new  List<TodoItemCommentData>();

        public TodoItemData()
        { }

        /// <summary>
        /// This constructor does not enforce entity validation rules.
        /// </summary>
        public TodoItemData(long id,
                            long todoListId,
                            string title,
                            string description,
                            long editorId,
                            TodoItemStatus status,
                            TodoItemPriority priority,
                            DateTime startDate,
                            DateTime dueDate,
                            List<TodoAssignmentData> assignedTo,
                            List<TodoItemCommentData> comments)
        {
            // Id is not declared in this class; it is assigned through the CmsData base.
            Id = id;
            TodoListId = todoListId;
            Title = title;
            Description = description;
            EditorId = editorId;
            Status = status;
            Priority = priority;
            StartDate = startDate;
            DueDate = dueDate;
            // The caller's lists are kept by reference, so any later change the caller makes to
            // them shows up on this item.
            AssignedTo = assignedTo;
            Comments = comments;
        }

        /// <summary>
        /// Gets or sets the ID of the TODO list the item belongs to.
        /// </summary>
        public long TodoListId
        {
            get { return _todoListId; }
            set { _todoListId = value; }
        }
        
        /// <summary>
        /// Gets or set the ID of the user who last edited this TODO item.
        /// </summary>
        public long EditorId
        {
            get { return _editorId; }
            set { _editorId = value; }
        }

        /// <summary>
        /// Gets or sets the title of the TODO item.
        /// </summary>
        [StringLengthValidator(0, 200,
            MessageTemplate = "Title is required and has a maximum length of 200.")]
        public string Title
        {
            get { return _title; }
            // Title and Description are length-checked only when the Validation Application Block
            // validates the object, never on assignment.
            set { _title = value; }
        }

        /// <summary>
        /// Gets or sets the description of the TODO item.
        /// </summary>
        [StringLengthValidator(0, 200,
            MessageTemplate = "Description is required and has a maximum length of 200.")]
        public string Description
        {
            get { return _description; }
            set { _description = value; }
        }

        /// <summary>
        /// Gets or sets the status for the TODO item.
        /// </summary>
        public TodoItemStatus Status
        {
            get { return _status; }
            set { _status = value; }
        }

        /// <summary>
        /// Gets or sets the priority of the TODO item.
        /// </summary>
        public TodoItemPriority Priority
        {
            get { return _priority; }
            set { _priority = value; }
        }

        /// <summary>
        /// Gets or sets the date/time the TODO item should be started.
        /// </summary>
        public DateTime StartDate
        {
            get { return _startDate; }
            set { _startDate = value; }
        }

        /// <summary>
        /// Gets or sets the date/time the TODO item is due.
        /// </summary>
        public DateTime DueDate
        {
            get { return _dueDate; }
            set { _dueDate = value; }
        }

        /// <summary>
        /// Gets or sets a list of users that have assignment for the TODO item.
        /// </summary>
        public List<TodoAssignmentData> AssignedTo
        {
            get { return _assignedTo; }
            set { _assignedTo = value; }
        }

        /// <summary>
        /// Gets or sets a list of comments that have been made on the TODO item.
        /// </summary>
        public List<TodoItemCommentData> Comments
        {
            get { return _comments; }
            set { _comments = value; }
        }
    }
}
