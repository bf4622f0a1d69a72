namespace Jallavik.Cms.Sync.Client
{
    using FileSync.Common;

    /// <summary>
    /// This checks the LegacySyncConfig to see if there is a connection string, that's relevent and updates all relationships
    /// </summary>
    public class ConnectionStringRelationshipUpgrade : IRelationshipUpgrade
    {
        public void Execute(Relationship relationship)
        {
            // Comparison ignores case and surrounding whitespace, so a difference only in letter
            // case does not trigger a save.
            if (relationship.LocalSite.ConnectionString.Trim().ToLower() != LegacySyncConfig.ConnectionString.Trim().ToLower())
            {
                // The legacy value is stored as is, without trimming.
                relationship.LocalSite.ConnectionString = LegacySyncConfig.ConnectionString;
                relationship.SaveAll();
            }
        }
    }
}
