using System;

namespace Jallavik.Cms.Analytics.Provider
{
    /// <summary>
    /// Defines a Report.  Includes information about the report (ie: ID, Name, Category)
    /// </summary>
    [Serializable()]
    public class ReportDefinition
    {
        public ReportDefinition() { }
        /// <summary>
        /// All three fields are copied as given. Null is not rejected.
        /// </summary>
        public ReportDefinition(string id, string name, string category) { this.Id = id; this.Name = name; this.Category = category; }
        public string Id { get; set; }
        public string Name { get; set; }
        public string Category { get; set; }
    }
}
