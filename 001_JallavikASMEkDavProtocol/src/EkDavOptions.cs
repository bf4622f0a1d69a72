using Jallavik.ASM.EkDavProtocol.Server;

namespace Jallavik.ASM.EkDavProtocol
{
    /// <summary>
    /// Handles a WebDAV OPTIONS request: tells the client that this is a class 1 and 2 (locking)
    /// DAV server and which methods it answers.
    /// </summary>
    internal class EkDavOptions : EkDav
    {
        internal const string AllowedMethods = "OPTIONS, PROPFIND, PROPPATCH, GET, HEAD, PUT, MKCOL, DELETE, COPY, MOVE, LOCK, UNLOCK";

        public EkDavOptions(EkBaseDavCore core, EkBaseDavRequest request, IEkDavResponse response) :
            base(core, request, response)
        {
        }

        public override void HandleRequest()
        {
            response.AddHeader("DAV", "1, 2");
            // Office and Windows clients author through DAV only when the server says so.
            response.AddHeader("MS-Author-Via", "DAV");
            response.AddHeader("Allow", AllowedMethods);
            response.StatusCode = 200;
            response.StatusDescription = "OK";
        }
    }
}
