/*
 * Event data listing the ids of the selected tree nodes; Ids is null when the constructor gets no
 * array.
 */
using System;
using System.ComponentModel;
using DataContract = System.Runtime.Serialization.DataContractAttribute;
using DataMember = System.Runtime.Serialization.DataMemberAttribute;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo.Widgets
{
    [Serializable]
    [ToolboxItem(false)]
    public class TreeSelectionEventArgs : EventArgs
    {
        public TreeSelectionEventArgs(string[] ids = null)
        {
            Ids = ids;
        }

        public string[] Ids { get; set; }
    }
}
