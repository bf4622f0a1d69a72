/*
 * A 412 result, either with the standard text and id -1, or with a caller-given description and
 * item id.
 */
namespace Jallavik.ASM.EkDavProtocol.Response
{
    public class PreconditionFailedResponse : EkDAVResponse
    {
        public PreconditionFailedResponse() :
            base(412, "Precondition Failed", -1)
        { }
        public PreconditionFailedResponse(string description, long id) :
            base(412, description, id)
        { }
    }
}
