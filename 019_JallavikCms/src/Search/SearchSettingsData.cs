using System;

namespace Jallavik.Cms.Search
{
    /// <summary>
    /// Corresponds to the settings that instruct how search should work for a particular application
    /// </summary>
    [Serializable]
    public class SearchSettingsData
    {
        /// <summary>
        /// Empty is a single shared instance and its properties have public setters, so a change
        /// made through Empty is seen by every caller.
        /// </summary>
        private static readonly SearchSettingsData _empty = new SearchSettingsData
        {
            ContentSource = string.Empty,
            Interval = 0,
            Filter = null,
            UniqueId = string.Empty,
            QueryService = string.Empty
        };

        /// <summary>
        /// A new instance starts with a non-null Provider and Filter; the other strings stay null
        /// until set.
        /// </summary>
        public SearchSettingsData()
        {
            this.Provider = new SearchProvider();
            this.Filter = new CrawlFilter();
        }

        /// <summary>
        /// Returns an empty setting object.
        /// </summary>
        public static SearchSettingsData Empty
        {
            get { return _empty; }
        }

        /// <summary>
        /// Settings related to search provider communcation
        /// </summary>
        public SearchProvider Provider
        {
            get;
            set;
        }

        /// <summary>
        /// The unique identifier for the search content source for a single application
        /// </summary>
        public string UniqueId
        {
            get;
            set;
        }

        /// <summary>
        /// The type of content/objects being searched
        /// </summary>
        public string ContentSource
        {
            get;
            set;
        }

        /// <summary>
        /// The interval to "Recrawl" when performing an "Incremental Crawl"
        /// </summary>
        public long Interval
        {
            get;
            set;
        }

        /// <summary>
        /// The service implementation to use when administering
        /// </summary>
        public string AdminService
        {
            get;
            set;
        }

        /// <summary>
        /// The service implementation to use when querying
        /// </summary>
        public string QueryService
        {
            get;
            set;
        }

        /// <summary>
        /// Allows indexed objects to be filtered when using a LINQ-based search provider
        /// </summary>
        /// <remarks>
        /// Unfortunately, if using the FAST Search engine, the filter is compiled into a regular expression.
        /// This means that the Regular Expression engine of fast and the .Net Regular Expression engine may not have the same support.
        /// Testing and vaildation is incredibly strongly advised.
        /// </remarks>
        public CrawlFilter Filter
        {
            get;
            set;
        }

        /// <summary>
        /// Returns true if these search settings are enabled for the current application
        /// <para>
        /// Example: the search settings could be disabled but while using the Fast 4SP service the site would still be functional
        /// </para>
        /// </summary>
        public bool IsActive
        {
            get;
            set;
        }

        /// <summary>
        /// Any extended configuration of any custom providers or features can be stored here.
        /// </summary>
        public string ExtendedConfiguration
        {
            get;
            set;
        }

        /// <summary>
        /// Only UniqueId, QueryService and Provider are compared. This throws if Provider is null
        /// on this instance.
        /// </summary>
        public override bool Equals(object obj)
        {
            var rhs = obj as SearchSettingsData;
            return rhs != null
                && this.UniqueId == rhs.UniqueId
                && this.QueryService == rhs.QueryService
                && this.Provider.Equals(rhs.Provider);
        }

        /// <summary>
        /// The hash comes from ToString, which uses UniqueId and Provider.AdminEndpoint. Equal
        /// objects therefore need equal endpoints, which holds only if Provider.Equals compares
        /// AdminEndpoint.
        /// </summary>
        public override int GetHashCode()
        {
            return this.ToString().GetHashCode();
        }

        public override string ToString()
        {
            var output = this.UniqueId;

            // Null-checked here although Equals dereferences Provider without a check.
            if (this.Provider != null)
            {
                output += " |" + this.Provider.AdminEndpoint;
            }

            return output;
        }
    }
}
