namespace Jallavik.FileSync.Framework.DrareZaReference
{
    /// <summary>The client channel of the file sync service (completing the service reference).</summary>
    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    public interface IFileSyncServiceChannel : IFileSyncService, global::System.ServiceModel.IClientChannel
    {
    }
}
