    using Jallavik.FileSync.Common;

    using System.IO;

    namespace Jallavik.Sync.SyncServices
    {
        internal class IsRemotePathFolderAction
        {
            /// <summary>
            /// Handles the specified remote request.
            /// </summary>
            /// <param name="parameters">Parameters that are being passed into this action.</param>
            /// <returns>The serialized result indicating whether the path is an existing folder.</returns>
            internal static byte[] HandleRequestForPeer(object[] parameters)
            {
                if (parameters.Length < 1)
                {
                    return null;
                }

                string path = parameters[0].ToString();
                ActionResultBoolean result = new ActionResultBoolean();
                result.ReturnValue = Directory.Exists(path);

                return BinaryObjectSerializer<ActionResultBoolean>.Serialize(result);
            }
        }
    }
