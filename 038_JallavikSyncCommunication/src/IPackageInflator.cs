/*
 * Declares an assembly-internal operation that returns a PackageSyncEnvelope from a service, a
 * package and an envelope.
 */
namespace Jallavik.Sync.Communication
{
    using Jallavik.FileSync.Common;
    using Jallavik.FileSync.Common.FileEvents;


    internal interface IPackageInflator
    {
        PackageSyncEnvelope Inflate(SyncCommunicationScheduledService service, PackageEntity package, PackageSyncEnvelope envelope);
    }
}
