/*
 * Fixed 424 Failed Dependency result with no item id (-1).
 */
namespace Jallavik.ASM.EkDavProtocol.Response
{
    public class FailedDependencyResponse : EkDAVResponse
    {
        public FailedDependencyResponse() :
            base(424, "Failed Dependency", -1)
        { }
    }
}
