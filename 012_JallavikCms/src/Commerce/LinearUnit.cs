/*
 * Lists the two length units, inches and centimeters, marked for data contract serialization.
 */
using System.Runtime.Serialization;

namespace Jallavik.Cms.Commerce
{
    public enum LinearUnit
    {
        [EnumMember]
        Inches,
        [EnumMember]
        Centimeters
    }
}
