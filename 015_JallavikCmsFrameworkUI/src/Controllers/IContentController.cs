/*
 * Declares the operations a content controller offers over a ContentModel. A single item is
 * fetched by id, and the checkout, edit, check-in, cancel and delete steps are keyed by id. Save
 * and update take ContentData, and lists are loaded with filters and paging. Every method returns
 * void, so any result has to surface through state such as the ControllerModel inherited from
 * IController.
 */
using System.Collections.Generic;

using Jallavik.Cms.Framework.UI.MVC;
using Jallavik.Cms.Framework.UI.Models;
using Jallavik.Cms.Common;

namespace Jallavik.Cms.Framework.UI.Controllers
{
    public interface IContentController : MVC.IController<ContentModel>
    {
        void GetItem(long contentId);
        void Checkout(long contentId);
        void Edit(long contentId);
        void CheckIn(long contentId);
        void Cancel(long contentId);
        void Delete(long contentId);
        void Save(ContentData contentData);
        void Update(ContentData contentData);
        /// <summary>
        /// The four LoadList overloads share base filters, paging, ordering and the metadata flag,
        /// and differ only in the second filter list: none, taxonomy, collection or metadata
        /// filters.
        /// </summary>
        void LoadList(List<ICriteriaFilter<ContentProperty>> filters, PagingInfo paging, ContentProperty orderBy, EkEnumeration.OrderByDirection orderDirection, bool ReturnMetada);
        void LoadList(List<ICriteriaFilter<ContentProperty>> filters, List<ICriteriaFilter<Content.ContentTaxonomyProperty>> taxonomyFilters, PagingInfo paging, ContentProperty orderBy, EkEnumeration.OrderByDirection orderDirection, bool ReturnMetada);
        void LoadList(List<ICriteriaFilter<ContentProperty>> filters, List<ICriteriaFilter<Common.ContentCollectionProperty>> collectionFilters, PagingInfo paging, ContentProperty orderBy, EkEnumeration.OrderByDirection orderDirection, bool ReturnMetada);
        void LoadList(List<ICriteriaFilter<ContentProperty>> filters, List<IContentMetadataFilter> metadataFilters, PagingInfo paging, ContentProperty orderBy, EkEnumeration.OrderByDirection orderDirection, bool ReturnMetada);
    }
}
