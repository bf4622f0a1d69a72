/*
 * Data contract for a storage service's description, affinity group, location and label, in that
 * order; AffinityGroup and Location are omitted when null, while Description and Label are written
 * even when null.
 */
using System.Runtime.Serialization;

namespace Jallavik.Cloud.Azure.ServiceManagement
{
    [DataContract(Namespace = "http://schemas.microsoft.com/windowsazure")]
    public class StorageServiceProperties : IExtensibleDataObject
    {
        [DataMember(Order = 1)]
        public string Description { get; set; }

        [DataMember(Order = 2, EmitDefaultValue = false)]
        public string AffinityGroup { get; set; }

        [DataMember(Order = 3, EmitDefaultValue = false)]
        public string Location { get; set; }

        [DataMember(Order = 4)]
        public string Label { get; set; }
        public ExtensionDataObject ExtensionData { get; set; }
    }
}
