using Jallavik.ASM.EkDavProtocol.Response;
using Jallavik.ASM.EkDavProtocol.Server;

namespace Jallavik.ASM.EkDavProtocol
{
    /// <summary>
    /// Handles a PUT request: replaces a resource's content, turns a lock-null item into a
    /// resource, or creates the resource in its folder. A missing folder is a conflict.
    /// </summary>
    internal class EkDavPut : EkDav
    {
        public EkDavPut(EkBaseDavCore core, EkBaseDavRequest request, IEkDavResponse response) :
            base(core, request, response)
        {
        }

        public override void HandleRequest()
        {
            string path = UrlFragment();
            IEkFolderPathItem item = GetFolderPathItem(path);
            EkDAVResponse result;

            if (item is IEkDavFolder)
            {
                throw new EkDavProtocolException(405, "Method Not Allowed");
            }
            else if (item is ILockNull)
            {
                result = ((ILockNull)item).ConvertToResource(core.FilterStreamInput, request.ContentType);
            }
            else if (item is IEkResource)
            {
                result = ((IEkResource)item).SaveFromStream(core.FilterStreamInput, request.ContentType);
            }
            else if (item == null)
            {
                IEkDavFolder folder = GetFolderPathItem(ParentPath(path)) as IEkDavFolder;
                if (folder == null)
                {
                    throw new EkDavProtocolException(409, "Conflict");
                }
                result = folder.CreateResource(ItemName(path), core.FilterStreamInput, request.ContentType);
            }
            else
            {
                throw new EkDavProtocolException(405, "Method Not Allowed");
            }

            WriteStatus(result);
        }
    }
}
