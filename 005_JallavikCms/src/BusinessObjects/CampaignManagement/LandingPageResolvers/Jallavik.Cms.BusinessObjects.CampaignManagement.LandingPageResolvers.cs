using System;
using System.Collections.Generic;

namespace Jallavik.Cms.BusinessObjects.CampaignManagement.LandingPageResolvers {
    
    
    /// <summary>
    /// Loads the landing page resolver types.
    /// </summary>
    public interface IResolverManagerAssemblyLoader {
        
        /// <summary>
        /// Method to retrieve all resolver types in the resolvers folder.
        /// </summary>
        /// <returns>The resolver types</returns>
        List<Type> ResolverTypes();
    }
}
