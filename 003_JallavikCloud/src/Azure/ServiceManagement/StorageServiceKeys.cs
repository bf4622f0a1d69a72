/*
 * Data contract holding a storage service's primary and secondary keys, in that order; both are
 * written even when null, and unknown elements go to ExtensionData.
 */
using System.Runtime.Serialization;

namespace Jallavik.Cloud.Azure.ServiceManagement
{
    [DataContract(Namespace = "http://schemas.microsoft.com/windowsazure")]
    public class StorageServiceKeys : IExtensibleDataObject
    {
        [DataMember(Order = 1)]
        public string Primary { get; set; }

        [DataMember(Order = 2)]
        public string Secondary { get; set; }

        public ExtensionDataObject ExtensionData { get; set; }
    }
}
