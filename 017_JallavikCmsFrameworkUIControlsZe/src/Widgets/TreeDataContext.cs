/*
 * Request state passed along the processor chain: tree criteria, selection mode and the ids to
 * mark. Node Ids are matched by exact string equality, and a null or empty array marks nothing.
 */
using System;
using System.ComponentModel;
using Jallavik.Cms.Common;
using Jallavik.Cms.Content;
using DataContract = System.Runtime.Serialization.DataContractAttribute;
using DataMember = System.Runtime.Serialization.DataMemberAttribute;
using Jallavik.Cms.Framework.UI.Tree;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo.Widgets
{
    [Serializable]
    [ToolboxItem(false)]
    public class TreeDataContext
    {
        public TreeCriteria Criteria { get; set; }
        public TreeSelectionMode SelectionMode { get; set; }
        public string[] SelectedIds { get; set; }
        public string[] ExpandedIds { get; set; }
    }
}
