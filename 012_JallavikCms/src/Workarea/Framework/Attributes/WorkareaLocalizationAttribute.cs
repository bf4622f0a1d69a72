/*
 * Class-level attribute holding a resource base name in Resource. It allows one per class, and its
 * public setter allows changes after construction.
 */
using System;

namespace Jallavik.Cms.Workarea.Framework.Attributes
{
    [AttributeUsage(AttributeTargets.Class, AllowMultiple = false, Inherited = false)]
    public class WorkareaLocalizationAttribute : Attribute
    {
        public WorkareaLocalizationAttribute(string baseName)
        {
            Resource = baseName;
        }

        public string Resource { get; set; }
    }
}
