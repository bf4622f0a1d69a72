/*
 * Numbers configuration settings with fixed integers 0 to 10, so each keeps its value if members
 * are reordered.
 */
namespace Jallavik.Cms
{

	#region AsetConfigType

	public enum AsetConfigType: int
	{
        CatalogLocation = 0,
        CatalogName = 1,
        DomainName = 2,
        FileTypes = 3,
        StorageLocation = 4,
        WebShareDir = 5,
        UserName = 6,
        Password = 7,
        ServerName = 8,
        LoadBalanced = 9,
        pdfGenerator = 10

	}

	#endregion

}
