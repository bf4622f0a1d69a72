/*
 * Unknown comes first, so it is the enum's default value, zero.
 */
namespace Jallavik.WindowsServices.Core
{
    public enum ServiceRestartMechanism
    {
        Unknown,
        TimeBound,
        FrequencyBound
    }
}
