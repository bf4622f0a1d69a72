/*
 * Request message for a change batch: the batch size is a header the receiver must understand, and
 * the destination's sync knowledge is the body.
 */
using System;
using System.ServiceModel;
using Microsoft.Synchronization;

namespace Jallavik.FileSync.Common
{
  [Serializable]
  [MessageContract]
  public class ClassicGetChangeBatchData
  {
    [MessageHeader(MustUnderstand = true)]
    public uint BatchSize { get; set; }

    [MessageBodyMember(Order = 0)]
    public SyncKnowledge DestinationKnowledge { get; set; }
  }
}
