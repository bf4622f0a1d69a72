using System;
using System.Collections.Generic;

namespace Jallavik.Cms.Search
{
    /// <summary>
    /// Represents a suggested result set.
    /// </summary>
    [Serializable]
    public class SuggestedResultSet
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="SuggestedResultSet"/> class.
        /// </summary>
        public SuggestedResultSet()
        {
            // Both lists are created here and have private setters, so callers add to them rather
            // than replace them, and they are never null after construction.
            this.Phrases = new List<string>();
            this.SuggestedResults = new List<SuggestedResult>();
        }

        /// <summary>
        /// Gets or sets the id.
        /// </summary>
        /// <value>The id.</value>
        public Guid Id { get; set; }

        /// <summary>
        /// Gets or sets the name.
        /// </summary>
        /// <value>The name.</value>
        public string Name { get; set; }

        /// <summary>
        /// Gets the phrases.
        /// </summary>
        /// <value>The phrases.</value>
        public List<string> Phrases { get; private set; }

        /// <summary>
        /// Gets the suggested results.
        /// </summary>
        /// <value>The suggested results.</value>
        public List<SuggestedResult> SuggestedResults { get; private set; }

        /// <summary>
        /// Gets or sets the last modified.
        /// </summary>
        /// <value>The last modified.</value>
        public DateTime LastModified { get; set; }
    }
}
