/*
 * Fixed 200 OK result carrying the id of the item concerned.
 */
namespace Jallavik.ASM.EkDavProtocol.Response
{
    public class OkResponse : EkDAVResponse
    {
        public OkResponse(long id) :
            base(200, "OK", id)
        { }
    }
}
