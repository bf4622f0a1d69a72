using System.Runtime.CompilerServices;

// The sync service's common library (034) sets the CoreService profile members that have
// internal setters (LoadBalanceProfile's SendingServerName, ...).
[assembly: InternalsVisibleTo("Jallavik.FileSync.Common")]
// The database sync (033) fills the data transform context its strategies read.
[assembly: InternalsVisibleTo("Jallavik.DbSync.Framework")]
[assembly: InternalsVisibleTo("Jallavik.Sync.SyncServices")]
[assembly: InternalsVisibleTo("Jallavik.Sync.Communication")]
// The business objects (005) implement the internal content workflow contracts.
[assembly: InternalsVisibleTo("Jallavik.Cms.BusinessObjects")]
