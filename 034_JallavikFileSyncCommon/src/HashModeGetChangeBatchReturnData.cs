/*
 * Hash-mode reply to a change-batch request: the serialized batch as raw header bytes, and in the
 * body the cached retriever that supplies the change data.
 */
using System;
using System.ServiceModel;
using Microsoft.Synchronization.Extended;
using Microsoft.Synchronization.Files.Extended;

namespace Jallavik.FileSync.Common
{
  [Serializable]
  [MessageContract]
  public class HashModeGetChangeBatchReturnData
  {
    [MessageHeader]
    public byte[] ChangeBatch { get; set; }
    
    [MessageBodyMember(Order = 0)]
    public HashModeCachedChangeDataRetriever ChangeDataRetriever { get; set; }
  }
}
