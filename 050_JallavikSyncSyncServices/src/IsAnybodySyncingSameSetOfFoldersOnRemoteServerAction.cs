/*
 * Asks LoadBalancerSyncRouter whether another sync already covers the same folder set, using a
 * new-scope flag, an items string and a load-balancing profile. When three parameters are present,
 * the answer is wrapped in a serialized ActionResultBoolean.
 */
using System.Data.SqlClient;
using Jallavik.FileSync.Common;
using Microsoft.Synchronization;

namespace Jallavik.Sync.SyncServices
{
    static class IsAnybodySyncingSameSetOfFoldersOnRemoteServerAction
    {
        internal static byte[] HandleRequestForPeer(object[] parameters)
        {
            byte[] result = null;

            if (parameters.Length < 3)
            {
                return result;
            }

            bool newScope = (bool)parameters[0];

            string items = parameters[1].ToString();

            LoadBalancingProfile loadBalancingProfile = parameters[2] as LoadBalancingProfile;

            bool isSame = LoadBalancerSyncRouter.IsAnybodySyncingSameSetOfFoldersOnRemoteServer(newScope, items, loadBalancingProfile);

            return BinaryObjectSerializer<ActionResultBoolean>.Serialize(new ActionResultBoolean() { ReturnValue = isSame });
        }
    }
}
