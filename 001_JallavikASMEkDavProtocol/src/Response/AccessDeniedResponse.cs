/*
 * Fixed 401 Access Denied result carrying no item id (-1).
 */
namespace Jallavik.ASM.EkDavProtocol.Response
{
    public class AccessDeniedResponse : EkDAVResponse
    {
        public AccessDeniedResponse() :
            base(401, "Access Denied", -1)
        { }
    }
}
