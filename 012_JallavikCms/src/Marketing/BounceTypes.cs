/*
 * The three outcomes GetBounceType can report for a message body.
 */
namespace Jallavik.Cms.Marketing
{
    public enum BounceTypes
    {
        SoftBounce, 
        HardBounce, 
        NotBounce
    }
}
