/*
 * Nullable batch counts with setters internal to the assembly. Both are data members and stay null
 * until set.
 */
namespace Jallavik.Cms.CoreService
{
    using System;
    using System.Runtime.Serialization;

    [Serializable]
    [DataContract]
    public class DatabaseBatchAppliedState
    {
        [DataMember]
        public int? CurrentBatchNumber { get; internal set; }

        [DataMember]
        public int? TotalBatchesToApply { get; internal set; }
    }
}
