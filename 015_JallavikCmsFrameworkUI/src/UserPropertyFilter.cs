/*
 * Serializable filter on a user property: display label, property name and value.
 */
using System;

namespace Jallavik.Cms.Framework.UI
{
    [Serializable]
    public class UserPropertyFilter
    {
        public string Label { get; set; }
        public string Name { get; set; }
        public string Value { get; set; }
    }
}
