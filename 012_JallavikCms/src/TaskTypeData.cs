/*
 * A task type with its category id, active flag, title and description as public fields.
 */
using System;

namespace Jallavik.Cms
{
    [Serializable]
    public class TaskTypeData
    {
        public long ID;
        public long CategoryID;
        public int Active;
        public string Title = "";
        public string Description = "";
    }
}
