using System.Runtime.CompilerServices;

// The sync service's common library (034) sets the CoreService profile members that have
// internal setters (LoadBalanceProfile's SendingServerName, ...).
[assembly: InternalsVisibleTo("Jallavik.FileSync.Common")]
[assembly: InternalsVisibleTo("Jallavik.Sync.SyncServices")]
