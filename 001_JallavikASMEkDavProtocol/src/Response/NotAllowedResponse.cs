/*
 * Fixed 405 Method Not Allowed result with no item id (-1).
 */
namespace Jallavik.ASM.EkDavProtocol.Response
{
    public class NotAllowedResponse : EkDAVResponse
    {
        public NotAllowedResponse() :
            base(405, "Method Not Allowed", -1)
        { }
    }
}
