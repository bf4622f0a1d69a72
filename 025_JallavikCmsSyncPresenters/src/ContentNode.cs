using System.Collections.Generic;

namespace Jallavik.Cms.Sync.Presenters
{
    /// <summary>
    /// A folder or content item of a package profile's content tree; IsSelected marks the items
    /// that the profile's package holds.
    /// </summary>
    public class ContentNode
    {
        public ContentNode()
        {
            Nodes = new List<ContentNode>();
        }

        public long Id { get; set; }
        public string Name { get; set; }
        public bool IsFolder { get; set; }
        public bool IsMultiSiteFolder { get; set; }
        public bool IsSelected { get; set; }
        public List<ContentNode> Nodes { get; set; }
    }
}
