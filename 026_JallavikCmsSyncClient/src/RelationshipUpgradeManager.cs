namespace Jallavik.Cms.Sync.Client
{
    using System.Collections.Generic;

    /// <summary>
    /// Manages relationship upgrades over time.
    /// </summary>
    public class RelationshipUpgradeManager
    {
        /// <summary>
        /// The singleton instance.
        /// </summary>
        private static RelationshipUpgradeManager _instance;

        /// <summary>
        /// Prevents a default instance of the <see cref="RelationshipUpgradeManager" /> class from being created.
        /// </summary>
        private RelationshipUpgradeManager()
        {
        }

        /// <summary>
        /// Gets the singleton instance.
        /// </summary>
        public static RelationshipUpgradeManager Instance
        {
            get
            {
                if (_instance == null)
                {
                    _instance = new RelationshipUpgradeManager();
                }

                return _instance;
            }
        }

        /// <summary>
        /// Gets the available upgrades.
        /// </summary>
        /// <returns>The available upgrades.</returns>
        public List<IRelationshipUpgrade> Get()
        {
            // A new list is built on each call. The list order is the run order: connection string
            // upgrade first, then service endpoint upgrade.
            return new List<IRelationshipUpgrade>
            {
                new ConnectionStringRelationshipUpgrade(),
                new ServiceEndpointRelationshipUpgrade()
            };
        }

        /// <summary>
        /// Executes an upgrade against a relationship.
        /// </summary>
        /// <param name="relationship">The relationship to upgrade.</param>
        public void Upgrade(Relationship relationship)
        {
            // Upgrades run on every read, so each upgrade is applied again to relationships it has
            // already changed.
            foreach (var item in this.Get())
            {
                item.Execute(relationship);
            }
        }
    }
}
