/*
 * Fixed 500 result using the same text that Run sets for unexpected exceptions.
 */
using Jallavik.ASM.EkDavProtocol.Response;

namespace Jallavik.ASM.EkDavProtocol.Server
{
    public class ServerErrorResponse : EkDAVResponse
    {
        public ServerErrorResponse() :
            base(500, "Internal server error", -1)
        { }
    }
}
