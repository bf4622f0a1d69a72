/*
 * Passes a folder sync strategy event sent by a peer server to the matching peer handler, and
 * answers with a serialized boolean result. The first parameter names the event. The next three
 * carry the peer, the folder profile and the sync profile. An optional fifth carries the peer's
 * exception.
 */
namespace Jallavik.Sync.SyncServices
{
    using Jallavik.Cms.CoreService;
    using Jallavik.FileSync.Common;
    using System;

    internal class FireFolderSyncStrategiesAction
    {
        /// <summary>
        /// Method to process Folder Sync Strategy Events from Peer  
        /// </summary>
        /// <param name="parameters"></param>
        /// <returns></returns>
        internal static byte[] HandleRequestForPeer(object[] parameters)
        {
            // With fewer than four parameters the three required arguments cannot be filled, so
            // the request is refused with false instead of being indexed out of range.
            if (parameters.Length < 4)
            {
                return BinaryObjectSerializer<ActionResultBoolean>.Serialize(new ActionResultBoolean() { ReturnValue = false });
            }
            else
            {
                string FunctionName = parameters[0].ToString();
                // The as casts turn an argument of the wrong type into null, which is passed on to
                // the handler as it is.
                PeerServerDetails peerServer = parameters[1] as PeerServerDetails;
                FolderSyncProfile localFolderProfile = parameters[2] as FolderSyncProfile;
                SyncProfile localSyncProfile = parameters[3] as SyncProfile;
                Exception peerException = null;
                // Only the error event uses the exception; the other events read a fifth parameter
                // but ignore it.
                if (parameters.Length > 4)
                    peerException = parameters[4] as Exception;
                switch (FunctionName)
                {
                    case "OnAfterFolderSyncRunStartFromPeer":
                        {
                            ESyncNotificationStrategyPeerHandler.OnAfterFolderSyncRunStartFromPeer(peerServer, localFolderProfile, localSyncProfile);
                            break;
                        }
                    case "OnAfterFolderSyncRunCompleteFromPeer":
                        {
                            ESyncNotificationStrategyPeerHandler.OnAfterFolderSyncRunCompleteFromPeer(peerServer, localFolderProfile, localSyncProfile);
                            break;
                        }
                    case "OnAfterFolderSyncRunErrorFromPeer":
                        {
                            ESyncNotificationStrategyPeerHandler.OnAfterFolderSyncRunErrorFromPeer(peerException, peerServer, localFolderProfile, localSyncProfile);
                            break;
                        }
                    // An unknown event name calls no handler and answers false.
                    default:
                        {
                            return BinaryObjectSerializer<ActionResultBoolean>.Serialize(new ActionResultBoolean() { ReturnValue = false });
                        }
                }
            }


            // True only means a handler was called and returned; an exception from a handler is
            // not caught here.
            return BinaryObjectSerializer<ActionResultBoolean>.Serialize(new ActionResultBoolean() { ReturnValue = true });
        }

    }
}
