namespace Jallavik.Cloud.Common
{
    /// <summary>
    /// Commands of a cloud deployment: GetStatus, IncreaseInstances, Delete, Swap and
    /// CreateDeployment are the Azure provisioning service's; Deploy, Destroy, Update, Status and
    /// Halt the Amazon one's.
    /// </summary>
    public enum CloudCommandType
    {
        GetStatus = 0,
        IncreaseInstances,
        Delete,
        Swap,
        CreateDeployment,
        Deploy,
        Destroy,
        Update,
        Status,
        Halt,
    }
}
