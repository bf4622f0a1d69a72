using System;

namespace Jallavik.Cms.Search
{
    /// <summary>
    /// Houses properties common to all search provider components.
    /// </summary>
    [Serializable]
    public class SearchProviderComponent
    {
        /// <summary>
        /// Initial values for a search provider component.
        /// </summary>
        public SearchProviderComponent()
        {
            // Empty GUIDs and Type -1 mark a component not yet bound to an index or provider. -1
            // matches no SearchProviderComponentType constant.
            Id = Guid.Empty;
            Type = -1;
            ProviderId = Guid.Empty;
            // Credentials start non-null, but Endpoint and ExtendedConfiguration stay null until
            // set.
            Credentials = new SearchCredentials();
        }

        /// <summary>
        /// The GUID of this component. Same as SearchIndex.Id.
        /// </summary>
        public Guid Id { get; set; }

        /// <summary>
        /// For a list of valid values, see SearchProviderComponentType enumeration.
        /// </summary>
        public int Type { get; set; }

        /// <summary>
        /// The GUID of the parent SearchProvider.
        /// </summary>
        public Guid ProviderId { get; set; }

        /// <summary>
        /// The endpoint for this component.
        /// </summary>
        public string Endpoint { get; set; }

        /// <summary>
        /// Credentials needed to authenticate with this component.
        /// </summary>
        public SearchCredentials Credentials { get; set; }

        /// <summary>
        /// XML that supports this component's configuration.
        /// </summary>
        public string ExtendedConfiguration { get; set; }
    }
}
