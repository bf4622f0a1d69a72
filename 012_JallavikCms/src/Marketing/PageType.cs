/*
 * Page kinds. Because none is zero, a default value means none.
 */
namespace Jallavik.Cms.Marketing
{
    public enum PageType
    {
        none, 
        ClickMap, 
        Abandon
    }
}
