using Jallavik.Cms.Common;
using Jallavik.Cms.Instrumentation;
using Jallavik.Cms.Content;
using Jallavik.Cms.PageBuilder.DataIO;
using System.Collections.Generic;

namespace Jallavik.Cms.PageBuilder
{
    /// <summary>
    /// Stores the objects referenced by a page's widgets, per page and language.
    /// </summary>
    public class PageAssociation : CmsBusinessObject, IPageAssociation
    {
        private PageAssociationDal _pageAssociationDal;

        /// <summary>
        /// Initializes a new instance of the <see cref="PageAssociation" /> class.
        /// </summary>
        public PageAssociation()
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="PageAssociation" /> class.
        /// </summary>
        /// <param name="requestInformation">The <see cref="Jallavik.Cms.Common.EkRequestInformation"/>.</param>
        public PageAssociation(EkRequestInformation requestInformation)
            : base(requestInformation)
        {
        }

        /// <summary>
        /// Gets access to the service's DAL component. Most (possibly all)
        /// service methods should invoke methods in this component to access
        /// and retrieve data in a data source.  Data source agnostic.
        /// </summary>
        private PageAssociationDal PageAssociationDal
        {
            // The data layer is created on first use and needs RequestInformation, so the
            // parameterless constructor needs it set before any call.
            get
            {
                if (_pageAssociationDal == null)
                {
                    if (RequestInformation == null)
                    {
                        throw new InvalidObjectException("RequestInformation property must be set before using class.");
                    }
                    _pageAssociationDal = new PageAssociationDal(RequestInformation);
                }
                return _pageAssociationDal;
            }
        }

        /// <summary>
        /// Updates associations
        /// </summary>
        /// <param name="pageId">The page id</param>
        /// <param name="pageLanguage">The page language</param>
        /// <param name="objects">The associations to sync</param>
        public void Update(long pageId, int pageLanguage, List<ObjectData> objects)
        {
            Log.WriteStartMethod();
            try
            {
                // The list given replaces the stored associations for this page and language.
                PageAssociationDal.Update(pageId, pageLanguage, objects);
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// Gets a list of <see cref="PageAssociationData"/>, filtered by the
        /// specified criteria.
        /// </summary>
        /// <param name="criteria">
        /// The <see cref="PageAssociationProperty "/>, sorting, and paging
        /// criteria by which to filter results
        /// </param>
        /// <returns>
        /// A list of <see cref="PageAssociationData"/>
        /// </returns>
        public List<PageAssociationData> GetList(Jallavik.Cms.Common.Criteria<PageAssociationProperty> criteria)
        {
            Log.WriteStartMethod();
            try
            {
                return PageAssociationDal.GetList(criteria);
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// A typed Criteria as out parameter to enable returning a criteria object that has been structed in the provider
        /// </summary>
        /// <param name="criteria">Criteria object</param>
        /// <returns>List of <see cref="PageAssociationData"/></returns>
        List<PageAssociationData> IPageAssociation.GetListRef(ref Jallavik.Cms.Common.Criteria<PageAssociationProperty> criteria)
        {
            // The criteria passed by ref is handed on by value, so any change the data layer makes
            // to the criteria object itself is not returned.
            return GetList(criteria);
        }

        /// <summary>
        /// Deleted all <see cref="PageAssociation "/>
        /// for the specified id and language
        /// </summary>
        /// <param name="pageId">The page id</param>
        /// <param name="pageLanguage">The page language</param>
        public void Delete(long pageId, int pageLanguage)
        {
            // Deleting is an update with an empty list, which clears all associations for the page
            // and language.
            Update(pageId, pageLanguage, new List<ObjectData>());
        }
    }	
}
