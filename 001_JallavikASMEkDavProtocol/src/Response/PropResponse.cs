/*
 * Records the outcome for one property. The constructor copies the name and namespace out of the
 * Property struct, drops its value and keeps the result, so a MultipropResponse can list one
 * status per property.
 */
using Jallavik.ASM.EkDavProtocol.Server;

namespace Jallavik.ASM.EkDavProtocol.Response
{
    public class PropResponse
    {
        private string propName;
        private string propNamespace;
        private EkDAVResponse response;

        public PropResponse(Property prop, EkDAVResponse response)
        {
            propName = prop.Name;
            propNamespace = prop.Namespace;
            this.response = response;
        }

        public string PropName
        {
            get { return propName; }
        }

        public string PropNamespace
        {
            get { return propNamespace; }
        }

        public EkDAVResponse Response
        {
            get { return response; }
        }
    }
}
