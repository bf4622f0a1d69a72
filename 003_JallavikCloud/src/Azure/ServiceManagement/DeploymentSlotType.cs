/*
 * String constants naming the two deployment slots, Staging and Production.
 */
namespace Jallavik.Cloud.Azure.ServiceManagement
{
    public static class DeploymentSlotType
    {
        public const string Staging = "Staging";
        public const string Production = "Production";
    }
}
