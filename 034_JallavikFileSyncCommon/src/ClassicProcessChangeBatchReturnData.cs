/*
 * Reply to a process-change-batch request, with session statistics in a header and the applier
 * info, skipped changes and any exception object in the body.
 */
using System;
using System.ServiceModel;
using Microsoft.Synchronization;

namespace Jallavik.FileSync.Common
{
  [Serializable]
  [MessageContract]
  public class ClassicProcessChangeBatchReturnData
  {
    [MessageHeader]
    public SyncSessionStatistics SessionStatistics { get; set; }

    [MessageBodyMember]
    public byte[] ChangeApplierInfo { get; set; }

    [MessageBodyMember]
    public Exception InternalException { get; set; }

    [MessageBodyMember]
    public byte[] SkippedChangeList { get; set; }

    /// <summary>
    /// Nullable, so null can mean completion was never set, as distinct from true or false.
    /// </summary>
    [MessageBodyMember]
    public bool? ProcessChangeBatchCompleted { get; set; }
  }
}
