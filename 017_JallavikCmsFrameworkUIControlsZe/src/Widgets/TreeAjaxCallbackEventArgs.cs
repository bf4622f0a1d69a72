/*
 * Event data for a tree AJAX callback: the raw argument string, null when constructed without one,
 * and an AbortDefaultProcessing flag that starts false and that a handler can set.
 */
using System;
using System.ComponentModel;
using DataContract = System.Runtime.Serialization.DataContractAttribute;
using DataMember = System.Runtime.Serialization.DataMemberAttribute;
using KnownType = System.Runtime.Serialization.KnownTypeAttribute;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo.Widgets
{
    [Serializable]
    [ToolboxItem(false)]
    public class TreeAjaxCallbackEventArgs : EventArgs
    {
        public TreeAjaxCallbackEventArgs(string eventArgument = null)
        {
            EventArgument = eventArgument;
        }

        public string EventArgument { get; set; }
        public bool AbortDefaultProcessing { get; set; }
    }
}
