using System.ServiceModel;

namespace Jallavik.WindowsServices.Core
{
    /// <summary>
    /// The diagnostics service of the sync service: a diagnostics client registers the name of
    /// its server, and the service then pushes the service's diagnostics details to the event
    /// receiver that client runs on that server, until it unregisters.
    /// </summary>
    [ServiceContract(Namespace = "http://jallavik.example/syncdiagnosticsservice", Name = "SyncDiagnosticsService")]
    public interface ISyncDiagnosticsService
    {
        [OperationContract]
        void RegisterClient(string serverName);

        [OperationContract]
        void UnregisterClient(string serverName);
    }
}
