/*
 * Lists the two weight units, pounds and kilograms, marked for data contract serialization.
 */
using System.Runtime.Serialization;

namespace Jallavik.Cms.Commerce
{
    public enum WeightUnit
    {
        [EnumMember]
        Pounds,
        [EnumMember]
        Kilograms
    }
}
