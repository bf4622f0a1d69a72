/*
 * Request message for a change batch in hash mode: a batch size header the receiver must
 * understand, and the destination's Extended-namespace sync knowledge as the body.
 */
using System;
using System.ServiceModel;
using Microsoft.Synchronization.Extended;

namespace Jallavik.FileSync.Common
{
  [Serializable]
  [MessageContract]
  public class HashModeGetChangeBatchData
  {
    [MessageHeader(MustUnderstand = true)]
    public uint BatchSize { get; set; }

    [MessageBodyMember(Order = 0)]
    public SyncKnowledge DestinationKnowledge { get; set; }
  }
}
