using System;
using Jallavik.Cms.Common;
using Microsoft.Practices.EnterpriseLibrary.Validation.Validators;

namespace Jallavik.Cms.ToDo
{
    /// <summary>
    /// This class encapsulates the information about a TODO list.
    /// </summary>
    [Serializable()]
    public class TodoListData : CmsData<TodoListData>
    {
        /// <summary>
        /// Null until set. The 200-character limit is checked only by the Validation Application
        /// Block.
        /// </summary>
        private string _name;
        /// <summary>
        /// ObjectType and ObjectId together identify the object this list belongs to. The same
        /// ObjectId can refer to different objects under different types.
        /// </summary>
        private EkEnumeration.CMSObjectTypes _objectType;
        private long _objectId;

        public TodoListData()
        { }

        /// <summary>
        /// This constructor does not enforce entity validation rules.
        /// </summary>
        public TodoListData(string name, EkEnumeration.CMSObjectTypes objectType, long objectId)
        {
            Name = name;
            ObjectType = objectType;
            ObjectId = objectId;
        }

        /// <summary>
        /// Gets or set the name of the TODO list.
        /// </summary>
        [StringLengthValidator(0, 200,
            MessageTemplate = "Name is required and has a maximum length of 200 characters.")]
        public string Name
        {
            get { return _name; }
            set { _name = value; }
        }

        /// <summary>
        /// Gets or set the type of the selector system object.
        /// </summary>
        public EkEnumeration.CMSObjectTypes ObjectType
        {
            get { return _objectType; }
            set { _objectType = value; }
        }

        /// <summary>
        /// Gets or sets the ID of the selector system object.
        /// </summary>
        public long ObjectId
        {
            get { return _objectId; }
            set { _objectId = value; }
        }
    }
}
