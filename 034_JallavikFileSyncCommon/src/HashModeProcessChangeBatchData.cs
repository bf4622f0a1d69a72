/*
 * Hash-mode request asking the receiver to apply a change batch. It carries the resolution policy
 * as an integer header, the applier info and source changes as bytes, the hash-mode retriever, and
 * a RequestId set to a fresh Guid by the constructor.
 */
using System;
using System.ServiceModel;

namespace Jallavik.FileSync.Common
{
  [Serializable]
  [MessageContract]
  public class HashModeProcessChangeBatchData
  {
    public HashModeProcessChangeBatchData()
    {
      RequestId = Guid.NewGuid();
    }

    [MessageHeader]
    public int ResolutionPolicy { get; set; }

    [MessageBodyMember]
    public byte[] ChangeApplierInfo { get; set; }

    [MessageBodyMember]
    public byte[] SourceChanges { get; set; }

    [MessageBodyMember]
    public HashModeCachedChangeDataRetriever ChangeDataRetriever { get; set; }

    [MessageBodyMember]
    public Guid RequestId { get; set; }

    [MessageBodyMember]
    public bool AbortSyncBeforeStartingNew { get; set; }
  }
}
