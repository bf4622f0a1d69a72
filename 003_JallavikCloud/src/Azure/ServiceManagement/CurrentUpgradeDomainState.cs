/*
 * String constants naming the upgrade domain states Before and During.
 */
namespace Jallavik.Cloud.Azure.ServiceManagement
{
    public static class CurrentUpgradeDomainState
    {
        public const string Before = "Before";
        public const string During = "During";
    }   
}
