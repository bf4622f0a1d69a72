using System.Collections.Generic;

namespace Jallavik.Cms.Framework.UI.Search.Models
{
    /// <summary>
    /// An interface denoting the functionality required to describe a view or 
    /// controller model that supports faceting searches.  That is, return 
    /// results divided into specific "facet groups"
    /// </summary>
    public interface IFacetModel
    {
        /// <summary>
        /// The search refiners
        /// </summary>
        IList<Refinement> Refiners { get; set; }

        /// <summary>
        /// The facet groups
        /// </summary>
        IList<FacetGroup> FacetGroups { get; set; }

        /// <summary>
        /// Every facet node that has been selected
        /// </summary>
        IList<Facet> SelectedFacets { get; set; }
    }
}
