/*
 * Class-level attribute recording a data type, one per class and not inherited. The constructor
 * always overwrites the string default with its argument.
 */
using System;

namespace Jallavik.Cms.Workarea.Framework.Attributes
{
    [AttributeUsage(AttributeTargets.Class, AllowMultiple = false, Inherited = false)]
    public class WorkareaQueryAttribute : Attribute
    {
        protected Type _dataType = typeof(string);

        public WorkareaQueryAttribute(Type dataType)
        {
            _dataType = dataType;
        }

        public Type DataType
        {
            get { return _dataType; }
        }
    }
}
