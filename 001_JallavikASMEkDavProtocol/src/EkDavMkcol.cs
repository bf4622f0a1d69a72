using Jallavik.ASM.EkDavProtocol.Server;

namespace Jallavik.ASM.EkDavProtocol
{
    /// <summary>
    /// Handles a MKCOL request: creates a collection in an existing folder, or turns a lock-null
    /// item into one. A body is not understood, an existing item can't be made again and a
    /// missing folder is a conflict.
    /// </summary>
    internal class EkDavMkcol : EkDav
    {
        public EkDavMkcol(EkBaseDavCore core, EkBaseDavRequest request, IEkDavResponse response) :
            base(core, request, response)
        {
        }

        public override void HandleRequest()
        {
            if (request.ContentLength > 0)
            {
                throw new EkDavProtocolException(415, "Unsupported Media Type");
            }

            string path = UrlFragment();
            IEkFolderPathItem item = GetFolderPathItem(path);

            if (item is ILockNull)
            {
                WriteStatus(((ILockNull)item).ConvertToFolder());
                return;
            }

            if (item != null)
            {
                throw new EkDavProtocolException(405, "Method Not Allowed");
            }

            IEkDavFolder folder = GetFolderPathItem(ParentPath(path)) as IEkDavFolder;
            if (folder == null)
            {
                throw new EkDavProtocolException(409, "Conflict");
            }

            WriteStatus(folder.CreateFolder(ItemName(path)));
        }
    }
}
