/*
 * Data contract for one storage service as returned by the service management calls: its Url,
 * name, properties and keys, serialized in that order. Members marked EmitDefaultValue false are
 * left out when null, while Url is written even when null.
 */
using System;
using System.Runtime.Serialization;

namespace Jallavik.Cloud.Azure.ServiceManagement
{
    [DataContract(Namespace = "http://schemas.microsoft.com/windowsazure")]
    public class StorageService : IExtensibleDataObject
    {
        [DataMember(Order = 1)]
        public Uri Url { get; set; }

        [DataMember(Order = 2, EmitDefaultValue = false)]
        public string ServiceName { get; set; }

        [DataMember(Order = 3, EmitDefaultValue = false)]
        public StorageServiceProperties StorageServiceProperties { get; set; }                

        [DataMember(Order = 4, EmitDefaultValue = false)]
        public StorageServiceKeys StorageServiceKeys { get; set; }

        public ExtensionDataObject ExtensionData { get; set; }        
    }
}
