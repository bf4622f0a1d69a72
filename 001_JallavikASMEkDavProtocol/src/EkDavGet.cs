using System.Globalization;
using Jallavik.ASM.EkDavProtocol.Response;
using Jallavik.ASM.EkDavProtocol.Server;

namespace Jallavik.ASM.EkDavProtocol
{
    /// <summary>
    /// Handles a GET request: sends a resource's content with its type, length and date.
    /// Collections have no content to send, and a lock-null item is not found.
    /// </summary>
    internal class EkDavGet : EkDav
    {
        public EkDavGet(EkBaseDavCore core, EkBaseDavRequest request, IEkDavResponse response) :
            base(core, request, response)
        {
        }

        /// <summary>
        /// False for HEAD, which answers with the headers alone.
        /// </summary>
        protected virtual bool WriteBody
        {
            get { return true; }
        }

        public override void HandleRequest()
        {
            IEkFolderPathItem item = GetFolderPathItem(UrlFragment());
            CheckFolderPathItem(item);

            IEkResource resource = item as IEkResource;
            if (resource == null)
            {
                if (item is IEkDavFolder)
                {
                    response.AddHeader("Allow", "OPTIONS, PROPFIND, PROPPATCH, MKCOL, DELETE, COPY, MOVE, LOCK, UNLOCK");
                    throw new EkDavProtocolException(405, "Method Not Allowed");
                }
                throw new EkDavProtocolException(404, "Not Found");
            }

            long length = resource.ContentLength;
            response.ContentType = resource.ContentType;
            response.AddHeader("Last-Modified", resource.Modified.ToString("R", CultureInfo.InvariantCulture));

            // A held body gets its Content-Length when it is sent; otherwise, and for HEAD, the
            // resource's length is announced here.
            if (!WriteBody || !core.CalculateContentLength)
            {
                response.ContentLength = length;
            }

            response.StatusCode = 200;
            response.StatusDescription = "OK";

            if (WriteBody)
            {
                EkDAVResponse result = resource.WriteToStream(core.FilterStreamOutput, 0, length);
                if (result == null || !result.IsSuccess)
                {
                    WriteStatus(result);
                }
            }
        }
    }
}
