/*
 * Client tree settings. TreeTemplateBase puts the tree's JSON in Data and serializes the whole
 * object with JavaScriptSerializer into the initialization script.
 */
using System;
using DataContract = System.Runtime.Serialization.DataContractAttribute;
using DataMember = System.Runtime.Serialization.DataMemberAttribute;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo.Widgets
{
    [Serializable]
    [DataContract]
    public class TreeOptions : ITreeOptions
    {
        public string Data
        {
            get;
            set;
        }

        public string ControlUniqueId
        {
            get;
            set;
        }

        public bool AutoPostBackOnSelectionChanged
        {
            get;
            set;
        }

        public string BeforeAjax { get; set; }
    }
}
