using System.Runtime.CompilerServices;

// The sync service's common library (034) sets the CoreService profile members that have
// internal setters (SiteConfiguration, Identifiers, RequestDetails, ...).
[assembly: InternalsVisibleTo("Jallavik.FileSync.Common")]
