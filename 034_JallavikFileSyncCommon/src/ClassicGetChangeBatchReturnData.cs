/*
 * Reply to a change-batch request: the serialized batch travels as raw header bytes, and the body
 * holds the cached retriever that supplies the change data.
 */
using System;
using System.ServiceModel;
using Microsoft.Synchronization.Extended;
using Microsoft.Synchronization.Files.Extended;

namespace Jallavik.FileSync.Common
{
  [Serializable]
  [MessageContract]
  public class ClassicGetChangeBatchReturnData
  {
    [MessageHeader]
    public byte[] ChangeBatch { get; set; }

    [MessageBodyMember(Order = 0)]
    public ClassicCachedChangeDataRetriever ChangeDataRetriever { get; set; }
  }
}
