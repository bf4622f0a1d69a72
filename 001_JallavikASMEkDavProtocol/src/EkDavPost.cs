using Jallavik.ASM.EkDavProtocol.Response;
using Jallavik.ASM.EkDavProtocol.Server;

namespace Jallavik.ASM.EkDavProtocol
{
    /// <summary>
    /// Handles a POST request: WebDAV gives POST no meaning on its resources and collections, so
    /// it is refused with the methods that are allowed.
    /// </summary>
    internal class EkDavPost : EkDav
    {
        public EkDavPost(EkBaseDavCore core, EkBaseDavRequest request, IEkDavResponse response) :
            base(core, request, response)
        {
        }

        public override void HandleRequest()
        {
            response.AddHeader("Allow", EkDavOptions.AllowedMethods);
            WriteStatus(new NotAllowedResponse());
        }
    }
}
