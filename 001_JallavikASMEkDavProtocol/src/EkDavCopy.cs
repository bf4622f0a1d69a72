using System;
using Jallavik.ASM.EkDavProtocol.Response;
using Jallavik.ASM.EkDavProtocol.Server;

namespace Jallavik.ASM.EkDavProtocol
{
    /// <summary>
    /// Handles a COPY request: copies the item into the folder the Destination header names,
    /// under the destination's name. An existing destination is replaced only with Overwrite: T;
    /// Depth: 0 copies a collection without its members.
    /// </summary>
    internal class EkDavCopy : EkDav
    {
        public EkDavCopy(EkBaseDavCore core, EkBaseDavRequest request, IEkDavResponse response) :
            base(core, request, response)
        {
        }

        public override void HandleRequest()
        {
            string path = UrlFragment();
            IEkFolderPathItem item = GetFolderPathItem(path);
            CheckFolderPathItem(item);

            bool deep = Deep(item);
            string destPath = DestinationPath();

            if (string.Equals(path.TrimEnd('/'), destPath.TrimEnd('/'), StringComparison.Ordinal))
            {
                throw new EkDavProtocolException(403, "Forbidden");
            }

            IEkDavFolder destFolder = GetFolderPathItem(ParentPath(destPath)) as IEkDavFolder;
            if (destFolder == null)
            {
                throw new EkDavProtocolException(409, "Conflict");
            }

            bool overwrite = OverwriteHeader();
            if (!overwrite && GetFolderPathItem(destPath) != null)
            {
                WriteStatus(new PreconditionFailedResponse());
                return;
            }

            // The item replaces what stands at the destination only when the client allows it.
            EkFolderPathItem folderPathItem = item as EkFolderPathItem;
            if (folderPathItem != null)
            {
                folderPathItem.DelWhenReplace = overwrite;
            }

            EkDAVResponse result = Transfer(item, destFolder, ItemName(destPath), deep);

            WriteStatus(result);
        }

        /// <summary>
        /// Depth: infinity (the default) or 0 for COPY.
        /// </summary>
        protected virtual bool Deep(IEkFolderPathItem item)
        {
            string depth = DepthHeader();
            if (depth == null || depth.ToLowerInvariant() == "infinity")
            {
                return true;
            }
            if (depth == "0")
            {
                return false;
            }
            throw new EkDavProtocolException(400, "Bad Request");
        }

        protected virtual EkDAVResponse Transfer(IEkFolderPathItem item, IEkDavFolder destFolder, string destName, bool deep)
        {
            return item.CopyTo(destFolder, item, destName, deep);
        }
    }
}
