/*
 * Serializable name-and-type pair whose two strings are required members, so the data contract
 * serializer rejects input lacking either.
 */
using System;
using System.Runtime.Serialization;

namespace Jallavik.FileSync.Common
{
    [Serializable]
    [DataContract]
    public class MetadataItem
    {
        [DataMember(IsRequired = true)]
        public String Name { get; set; }

        [DataMember(IsRequired = true)]
        public String Type { get; set; }
    }
}
