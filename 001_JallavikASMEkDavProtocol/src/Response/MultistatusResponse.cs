/*
 * A 207 result gathering per-path EkMethodResponse entries in the order added. AddResponses takes
 * any number at once, and Responses hands back a new array each read, so callers cannot alter the
 * stored list.
 */
using System.Collections.Generic;

namespace Jallavik.ASM.EkDavProtocol.Response
{
    /** <summary>
     * Multi-status response
     * </summary>
     */
    public class MultistatusResponse : EkDAVResponse
    {
        private List<EkMethodResponse> methodResponseList;

        public MultistatusResponse() :
            base(207, "Multistatus", -1)
        {
            methodResponseList = new List<EkMethodResponse>();
        }

        public void AddResponses(params EkMethodResponse[] methodResponseArray)
        {
            methodResponseList.AddRange(methodResponseArray);
        }

        public EkMethodResponse[] Responses
        {
            get { return methodResponseList.ToArray(); }
        }
    }
}
