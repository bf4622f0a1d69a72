using System;
using System.Collections.Generic;
using System.ComponentModel;
using Jallavik.Cms.Common;
using Jallavik.Cms.PageBuilder;

namespace Jallavik.Cms.Framework.PageBuilder
{
    /// <summary>
    /// Hidden from IntelliSense but still public and callable.
    /// </summary>
    [EditorBrowsable(EditorBrowsableState.Never)] // No intellisense on this class
    public class PageAssociationManager : CmsApi<PageAssociationManager>
    {
        private IPageAssociation _pageAssociation;

        public PageAssociationManager()
            : base()
        {
        }

        public PageAssociationManager(ApiAccessMode mode)
            : base(mode)
        {
        }

        /// <summary>
        /// The service is created from RequestInformation on the first read and reused afterwards.
        /// </summary>
        protected IPageAssociation PageAssociationService
        {
            get
            {
                return _pageAssociation ?? (_pageAssociation = ObjectFactory.GetPageAssociation(RequestInformation));
            }
        }

        /// <summary>
        /// Retrieves a list of page associations which match a given set of criteria
        /// </summary>
        /// <param name="criteria">The criteria used to filter the results</param>
        /// <returns>The associations matching the given criteria</returns>
        public List<PageAssociationData> GetList(Criteria<PageAssociationProperty> criteria)
        {
            try
            {
                // Filtering is done by the service using the properties set in the criteria.
                return PageAssociationService.GetList(criteria);
            }
            catch (Exception ex)
            {
                // Logged, then rethrown unchanged.
                EkException.LogException(ex);
                throw;
            }
        }
    }
}
