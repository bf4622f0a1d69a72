/*
 * Pairs one item path with the result for that item, so a multistatus reply can report a separate
 * status per path.
 */
namespace Jallavik.ASM.EkDavProtocol.Response
{
    public class EkMethodResponse
    {
        private string itemPath;
        private EkDAVResponse response;

        public EkMethodResponse(string itemPath, EkDAVResponse response)
        {
            this.itemPath = itemPath;
            this.response = response;
        }

        public string ItemPath
        {
            get { return itemPath; }
        }

        public EkDAVResponse Response
        {
            get { return response; }
        }
    }
}
