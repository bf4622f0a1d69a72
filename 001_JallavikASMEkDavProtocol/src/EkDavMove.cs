using Jallavik.ASM.EkDavProtocol.Response;
using Jallavik.ASM.EkDavProtocol.Server;

namespace Jallavik.ASM.EkDavProtocol
{
    /// <summary>
    /// Handles a MOVE request: as COPY, but the item leaves its place, a collection always with
    /// all it holds. Its locks stay behind and end.
    /// </summary>
    internal class EkDavMove : EkDavCopy
    {
        public EkDavMove(EkBaseDavCore core, EkBaseDavRequest request, IEkDavResponse response) :
            base(core, request, response)
        {
        }

        protected override bool Deep(IEkFolderPathItem item)
        {
            string depth = DepthHeader();
            if (item is IEkDavFolder && depth != null && depth.ToLowerInvariant() != "infinity")
            {
                throw new EkDavProtocolException(400, "Bad Request");
            }
            return true;
        }

        protected override EkDAVResponse Transfer(IEkFolderPathItem item, IEkDavFolder destFolder, string destName, bool deep)
        {
            EkDAVResponse result = item.MoveTo(destFolder, item, destName);

            EkFolderPathItem folderPathItem = item as EkFolderPathItem;
            if (result != null && result.IsSuccess && !(result is MultistatusResponse) && folderPathItem != null)
            {
                folderPathItem.Forget(false);
            }

            return result;
        }
    }
}
