/*
 * Fixed 423 Locked result, with -1 as its item id.
 */
namespace Jallavik.ASM.EkDavProtocol.Response
{
    public class LockedResponse : EkDAVResponse
    {
        public LockedResponse() :
            base(423, "Locked", -1)
        { }
    }
}
