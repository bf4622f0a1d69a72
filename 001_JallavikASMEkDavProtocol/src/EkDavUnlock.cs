using Jallavik.ASM.EkDavProtocol.Server;

namespace Jallavik.ASM.EkDavProtocol
{
    /// <summary>
    /// Handles an UNLOCK request: ends the item's lock that the Lock-Token header names.
    /// </summary>
    internal class EkDavUnlock : EkDav
    {
        public EkDavUnlock(EkBaseDavCore core, EkBaseDavRequest request, IEkDavResponse response) :
            base(core, request, response)
        {
        }

        public override void HandleRequest()
        {
            IEkFolderPathItem item = GetFolderPathItem(UrlFragment());
            CheckFolderPathItem(item);

            string lockToken = request.Headers["Lock-Token"];
            if (string.IsNullOrEmpty(lockToken))
            {
                throw new EkDavProtocolException(400, "Bad Request");
            }

            IEkLock lockItem = item as IEkLock;
            if (lockItem == null)
            {
                throw new EkDavProtocolException(409, "Conflict");
            }

            // "<opaquelocktoken:x>" names the token x, as the If header's tokens are read.
            WriteStatus(lockItem.Unlock(EkBaseDavRequest.HeaderValue(lockToken.Trim())));
        }
    }
}
