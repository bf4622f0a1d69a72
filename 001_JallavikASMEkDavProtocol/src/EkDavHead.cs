using Jallavik.ASM.EkDavProtocol.Server;

namespace Jallavik.ASM.EkDavProtocol
{
    /// <summary>
    /// Handles a HEAD request: the headers GET would send, without the content.
    /// </summary>
    internal class EkDavHead : EkDavGet
    {
        public EkDavHead(EkBaseDavCore core, EkBaseDavRequest request, IEkDavResponse response) :
            base(core, request, response)
        {
        }

        protected override bool WriteBody
        {
            get { return false; }
        }
    }
}
