using Jallavik.Cms.Search.Expressions;

using System;
using System.Collections.Generic;
using System.Runtime.Serialization;

namespace Jallavik.Cms.Search
{
    /// <summary>
    /// Holds the specifications for refinements in a search.
    /// </summary>
    [Serializable]
    [DataContract]
    public class RefinementCriteria
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="RefinementCriteria"/> class.
        /// </summary>
        public RefinementCriteria()
        {
            // Keys are property names compared without regard to case, so "Title" and "title"
            // share one entry.
            refinementCollection = new Dictionary<string, RefinementInfo>(StringComparer.InvariantCultureIgnoreCase);
            // Refinement is off until a caller enables it.
            IsEnabled = false;
        }

        /// <summary>
        /// Gets the current collection.
        /// </summary>
        public ICollection<RefinementInfo> Items
        {
            get
            {
                // Returns the dictionary's live value collection, so later adds and clears show
                // through it.
                return refinementCollection.Values;
            }
        }

        /// <summary>
        /// Gets or sets a value indicating whether refinement is enabled.
        /// </summary>
        [DataMember]
        public bool IsEnabled { get; set; }

        /// <summary>
        /// Adds the specified data to the collection.
        /// </summary>
        /// <param name="refinement">The refinement data holder.</param>
        public void Add(Refinement refinement)
        {
            if (refinement != null)
            {
                // Reads refinement.Property.Name, so a refinement with a null property throws.
                if( refinementCollection.ContainsKey(refinement.Property.Name))
                {
                    // Appends to the existing entry for the same property name.
                    refinementCollection[refinement.Property.Name].Refinements.Add(refinement);
                }
                else
                {
                    // A new entry built from a single refinement carries no specification.
                    refinementCollection.Add(refinement.Property.Name, new RefinementInfo(refinement));
                }
            }
        }

        /// <summary>
        /// Adds the specified data to the collection.
        /// </summary>
        /// <param name="refinementSpecification">A RefinementSpecification instance.</param>
        public void Add(RefinementSpecification<PropertyExpression> refinementSpecification)
        {
            if (refinementSpecification != null)
            {
                // The specification's property must be non-null, since its name becomes the key.
                Add(new RefinementInfo(refinementSpecification));
            }
        }

        /// <summary>
        /// For internal use only.
        /// </summary>
        /// <param name="refinementInfo">A RefinementInfo instance.</param>
        protected void Add(RefinementInfo refinementInfo)
        {
            if (refinementInfo != null)
            {
                if (refinementCollection.ContainsKey(refinementInfo.Property.Name))
                {
                    // A specification replaces the whole entry for its property name, discarding
                    // refinements added earlier under that name.
                    refinementCollection[refinementInfo.Property.Name] = refinementInfo;
                }
                else
                {
                    refinementCollection.Add(refinementInfo.Property.Name, refinementInfo);
                }
            }
        }

        /// <summary>
        /// Clears the collection.
        /// </summary>
        public void Clear()
        {
            // Clears the entries only; IsEnabled keeps its value.
            refinementCollection.Clear();
        }

        /// <summary>
        /// Holds the collection.
        /// </summary>
        [DataMember]
        private Dictionary<string, RefinementInfo> refinementCollection;
    }
}
