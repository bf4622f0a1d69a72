using System;
using System.Collections.Generic;
using System.ComponentModel;
using Jallavik.Cms.Common;
using Jallavik.Cms.PageBuilder;

namespace Jallavik.Cms.Framework.PageBuilder
{
    /// <summary>
    /// Marked obsolete in favour of PageAssociationManager. This class has no access modifier, so
    /// it is internal to its assembly.
    /// </summary>
    [EditorBrowsable(EditorBrowsableState.Never)] // No intellisense on this class
    [Obsolete("Use Jallavik.Cms.Framework.PageBuilder.PageAssociationManager")]
    class PageAssociation : CmsApi<PageAssociation>
    {
        private IPageAssociation _pageAssociation;

        public PageAssociation()
            : base ()
        {
        }

        public PageAssociation(ApiAccessMode mode)
            : base(mode)
        {
        }

        protected IPageAssociation PageAssociationService
        {
            get
            {
                // Same lazy creation as in PageAssociationManager, written out as an explicit null
                // check.
                if (_pageAssociation == null)
                {
                    _pageAssociation = ObjectFactory.GetPageAssociation(RequestInformation);
                }

                return _pageAssociation;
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
                // Behaves the same as PageAssociationManager.GetList.
                return PageAssociationService.GetList(criteria);
            }
            catch (Exception ex)
            {
                // Logged, then rethrown with the original stack trace.
                EkException.LogException(ex);
                throw;
            }
        }
    }
}
