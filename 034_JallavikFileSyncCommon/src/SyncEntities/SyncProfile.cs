namespace Jallavik.Sync.Entities
{
    /// <summary>
    /// A sync profile as the queue's job handlers name it; ProfileEntity, what the profile
    /// manager reads, is one.
    /// </summary>
    public class SyncProfile
    {
    }

    /// <summary>A sync profile's stored row.</summary>
    public class ProfileEntity : SyncProfile
    {
        /// <summary>The error text of the profile's last run; empty when it succeeded.</summary>
        public string LastRunResult { get; set; }
    }
}
