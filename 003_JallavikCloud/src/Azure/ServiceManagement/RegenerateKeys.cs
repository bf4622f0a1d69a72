/*
 * Data contract for the request body of a key regeneration, carrying only KeyType; unknown
 * elements land in ExtensionData.
 */
using System.Runtime.Serialization;

namespace Jallavik.Cloud.Azure.ServiceManagement
{
    [DataContract(Namespace = "http://schemas.microsoft.com/windowsazure")]
    public class RegenerateKeys : IExtensibleDataObject
    {
        [DataMember(Order = 1)]
        public string KeyType { get; set; }

        public ExtensionDataObject ExtensionData { get; set; }
    }
}
