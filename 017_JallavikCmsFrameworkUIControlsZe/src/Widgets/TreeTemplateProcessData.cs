namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo.Widgets
{
    using DataContract = System.Runtime.Serialization.DataContractAttribute;
    using DataMember = System.Runtime.Serialization.DataMemberAttribute;
}
