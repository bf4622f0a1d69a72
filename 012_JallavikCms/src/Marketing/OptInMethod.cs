/*
 * How a subscriber joined: Email is zero and Imported is one.
 */
namespace Jallavik.Cms.Marketing
{
    public enum OptInMethod
    {
        Email, Imported
    }
}
