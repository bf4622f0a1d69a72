/*
 * Serializable search view-model types: FacetGroup bundles facets under a display name and a
 * property name, BaseModel gives subclasses a validation message collection and a string-keyed
 * value bag, and FacetsModel holds a list of groups.
 */
using System;
using System.Collections.Generic;

namespace Jallavik.Cms.Framework.UI
{
    [Serializable]
    public class FacetGroup
    {
        public string DisplayName { get; set; }
        public string PropertyName { get; set; }
        public IEnumerable<Facet> Facets { get; set; }
    }

    [Serializable]
    public abstract class BaseModel
    {
        public BaseModel()
        {
            this.ValidationMessages = new ValidationMessageCollection();
        }

        public ValidationMessageCollection ValidationMessages { get; set; }
        private IDictionary<String, Object> data = new Dictionary<String, Object>();

        /// <summary>
        /// Reading a key that was never set throws KeyNotFoundException; setting a key adds it or
        /// replaces its value.
        /// </summary>
        public Object this[String key]
        {
            get { return this.data[key]; }
            set { this.data[key] = value; }
        }
    }

    [Serializable]
    public class FacetsModel : BaseModel
    {
        public List<FacetGroup> FacetGroups { get; set; }
    }
}
