/*
 * Fixed 409 Conflict result with -1 as its item id.
 */
namespace Jallavik.ASM.EkDavProtocol.Response
{
    public class ConflictResponse : EkDAVResponse
    {
        public ConflictResponse() :
            base(409, "Conflict", -1)
        { }
    }
}
