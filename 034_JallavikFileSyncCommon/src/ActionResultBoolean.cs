/*
 * Wraps a nullable boolean return value so it can pass through data-contract and binary
 * serialization.
 */
using System;
using System.Runtime.Serialization;
namespace Jallavik.FileSync.Common
{
    [DataContract]
    [Serializable]
    public class ActionResultBoolean
    {
        [DataMember]
        public bool? ReturnValue { get; set; }
    }
}
