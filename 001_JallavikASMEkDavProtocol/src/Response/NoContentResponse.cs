/*
 * Fixed 204 No Content result, with -1 for its item id.
 */
namespace Jallavik.ASM.EkDavProtocol.Response
{
    public class NoContentResponse : EkDAVResponse
    {
        public NoContentResponse() :
            base(204, "No Content", -1)
        { }
    }
}
