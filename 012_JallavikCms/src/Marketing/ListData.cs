namespace Jallavik.Cms.Marketing
{
	using System;
    using Jallavik.Cms.Common;

    /// <summary>
    /// Defines a subscriber list.
    /// </summary>
    [Serializable]
    public class ListData
    {
        /// <summary>
        /// The defaults are Id 0, an empty Provider rather than null, Archive false and a
        /// subscriber count of 0. Name, Path and Query start null.
        /// </summary>
        private long id = 0;
        private string name;
        private string provider = "";
        private EkEnumeration.SubscriberListType listtype;
        private string path;
        private SubscriberCriteria query;
        private int number_of_subscribers = 0;
        private bool archive = false;

        /// <summary>
		/// data field for the id property.
		/// </summary>		
        public long Id
        {
            get { return this.id; }
            set { this.id = value; }
        }

        /// <summary>
        /// Gets or sets the subscriber list name.
        /// </summary>
        public string Name
        {
            get { return this.name; }
            set { this.name = value; }
        }

        /// <summary>
        /// Gets or sets the subscriber list type.
        /// </summary>
        public EkEnumeration.SubscriberListType ListType
        {
            get { return this.listtype; }
            set { this.listtype = value; }
        }

        /// <summary>
        /// Gets or sets the subscriber list path.
        /// </summary>
        public string Path
        {
            get { return this.path; }
            set { this.path = value; }
        }

        /// <summary>
        /// Gets or sets the criteria used to gather subscriber information from the database.
        /// </summary>
        public SubscriberCriteria Query
        {
            // The query may be null, and nothing here runs or checks the criteria.
            get { return this.query; }
            set { this.query = value; }
        }

        /// <summary>
        /// Gets or sets the number of subscribers in the list.
        /// </summary>
        public int Number_of_Subscribers
        {
            // This is a stored count set by callers. It is not computed from Query here or kept in
            // step with it.
            get { return this.number_of_subscribers; }
            set { this.number_of_subscribers = value; }
        }

        /// <summary>
        /// Gets or sets the provider.
        /// </summary>
        public string Provider
        {
            get { return this.provider; }
            set { this.provider = value; }
        }

        /// <summary>
        /// Gets or sets the archive value.
        /// </summary>
        public bool Archive
        {
            get { return this.archive; }
            set { this.archive = value; }
        }
    }
}
