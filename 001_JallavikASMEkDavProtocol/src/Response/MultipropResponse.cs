/*
 * A 207 result that collects one status per property as PropResponse entries, kept in the order
 * added. Responses returns a new array on each read, so changing it leaves the list untouched.
 */
using System.Collections.Generic;

namespace Jallavik.ASM.EkDavProtocol.Response
{
    public class MultipropResponse : EkDAVResponse
    {
        private List<PropResponse> propResponseList;

        public MultipropResponse() :
            base(207, "Multistatus", -1)
        {
            propResponseList = new List<PropResponse>();
        }

        public void AddResponses(params PropResponse[] propResponses)
        {
            propResponseList.AddRange(propResponses);
        }

        public PropResponse[] Responses
        {
            get { return propResponseList.ToArray(); }
        }
    }
}
