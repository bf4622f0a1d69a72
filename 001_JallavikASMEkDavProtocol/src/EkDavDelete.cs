using Jallavik.ASM.EkDavProtocol.Response;
using Jallavik.ASM.EkDavProtocol.Server;

namespace Jallavik.ASM.EkDavProtocol
{
    /// <summary>
    /// Handles a DELETE request: removes the item, a collection with all it holds. Items that
    /// could not be removed are listed in a multistatus answer.
    /// </summary>
    internal class EkDavDelete : EkDav
    {
        public EkDavDelete(EkBaseDavCore core, EkBaseDavRequest request, IEkDavResponse response) :
            base(core, request, response)
        {
        }

        public override void HandleRequest()
        {
            IEkFolderPathItem item = GetFolderPathItem(UrlFragment());
            CheckFolderPathItem(item);

            // A collection is always deleted with everything below it.
            string depth = DepthHeader();
            if (item is IEkDavFolder && depth != null && depth.ToLowerInvariant() != "infinity")
            {
                throw new EkDavProtocolException(400, "Bad Request");
            }

            EkDAVResponse result = item.Delete();

            // A deleted item keeps no locks or properties.
            EkFolderPathItem folderPathItem = item as EkFolderPathItem;
            if (result != null && result.IsSuccess && !(result is MultistatusResponse) && folderPathItem != null)
            {
                folderPathItem.Forget(true);
            }

            WriteStatus(result);
        }
    }
}
