using System;
using System.Collections.Generic;
using Jallavik.Cms.Framework;

namespace Jallavik.Cms.Search
{
    /// <summary>
    /// Contains properties common to all search providers.
    /// </summary>
    [Serializable]
    public class SearchProvider
    {
        /// <summary>
        /// Shared placeholder built by the same defaults as the constructor, plus an empty
        /// ExtendedConfiguration. It is private and never read by the shown code.
        /// </summary>
        static readonly SearchProvider _empty = new SearchProvider()
                                                                {
                                                                    Id = Guid.Empty,
                                                                    Type = -1,
                                                                    AdminCredentials = new SearchCredentials(),
                                                                    AdminEndpoint = String.Empty,
                                                                    ExtendedConfiguration = String.Empty,
                                                                    Components = new List<SearchProviderComponent>()
                                                                };

        /// <summary>
        /// Create an instance of a search provider.
        /// </summary>
        public SearchProvider()
        {
            // Guid.Empty with Type -1 marks a provider that has not been identified or typed yet.
            // -1 matches no SearchProviderType constant.
            Id = Guid.Empty;
            Type = -1;
            // Credentials and Components start non-null, so callers can add to them without a null
            // check.
            AdminCredentials = new SearchCredentials();
            // ExtendedConfiguration is not set here and stays null, unlike in the shared
            // placeholder above.
            AdminEndpoint = String.Empty;
            Components = new List<SearchProviderComponent>();
        }

        /// <summary>
        /// GUID that identifies this search provider.
        /// </summary>
        public Guid Id { get; set; }
        
        /// <summary>
        /// For a list of valid values, see SearchProviderType enumeration.
        /// </summary>
        public int Type { get; set; }
        
        /// <summary>
        /// Search provider administration interface endpoint.
        /// </summary>
        public string AdminEndpoint { get; set; }
        
        /// <summary>
        /// Credentials required to authenticate with the search provider's administration interface.
        /// </summary>
        public SearchCredentials AdminCredentials { get; set; }
        
        /// <summary>
        /// XML that supports provider configuration.
        /// </summary>
        public string ExtendedConfiguration { get; set; }
        
        /// <summary>
        /// A list of search provider components.
        /// </summary>
        public List<SearchProviderComponent> Components { get; set; }

        /// <summary>
        /// Identity rests on Id alone, so two providers with different endpoints or components but
        /// the same Id compare equal. All unsaved providers share Guid.Empty and so equal one
        /// another.
        /// </summary>
        public override bool Equals(object obj)
        {
            var searchProvider = obj as SearchProvider;

            // A null argument or an object of another type yields false.
            return (searchProvider != null && searchProvider.Id == Id);
        }

        public override int GetHashCode()
        {
            // Kept consistent with Equals: hashing Id alone keeps providers usable as dictionary
            // keys while their other fields change. Changing Id after insertion into a hashed set
            // loses the entry.
            return Id.GetHashCode();
        }

        public override string ToString()
        {
            // Yields the Id's GUID text, for example "00000000-0000-0000-0000-000000000000" for a
            // new provider.
            return Id.ToString();
        }
    }
}
