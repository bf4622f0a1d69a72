/*
 * A task category with a title, an active flag and its task types; Title starts empty, Types null.
 */
using System;
using System.ComponentModel;

namespace Jallavik.Cms
{
    [Serializable]
    public class TaskCategoryData : CmsData<TaskCategoryData>
    {
        public TaskCategoryData()
        {
            Title = "";
        }
        
        [Obsolete("Use Id property")]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public long ID { get { return Id; } set { Id = value; } }

        public string Title { get; set; }

        [Obsolete("Use IsActive property")]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public int Active;
        /// <summary>
        /// Only Active equal to 1 reads as true, so 2 or -1 read as false; setting writes 1 or 0.
        /// </summary>
        public bool IsActive 
        {
            get { return Active == 1;}
            set { Active = value ? 1 : 0; }
        }

        public TaskTypeData[] Types { get; set; }
    }
}
