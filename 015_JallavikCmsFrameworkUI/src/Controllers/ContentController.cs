/*
 * Turns UI requests into calls on the content manager and permission manager, and hands the
 * outcome to views as a ContentModel through UpdateViews. The constructor wires both managers to
 * one request-information object, and Edit relies on that object for the user id. Single-item
 * actions catch every exception and swap in a model whose Error holds a message looked up by key.
 * The LoadList overloads build a different criteria type for each kind of filter, run it, and copy
 * the rows and paging totals into the controller's model. The LoadList overloads catch nothing, so
 * their exceptions reach the caller.
 */
namespace Jallavik.Cms.Framework.UI.Controllers
{
    using System;
    using System.Collections.Generic;
    using System.Linq;

    using Jallavik.Cms.Common;
    using Jallavik.Cms.Content;
    using Jallavik.Cms.Framework.UI.Models;
    using Jallavik.Cms.Framework.UI.MVC;
    using Jallavik.Cms.Settings;
    using Content = Jallavik.Cms.Content;

    /// <summary>
    /// This controller provides access to content data.
    /// </summary>
    public class ContentController : Controller<ContentModel>, IContentController, ICriteria<ContentProperty>
    {
        #region Properties

        /// <summary>
        /// Gets or sets the content service object.
        /// </summary>
        protected Jallavik.Cms.Content.IContentManager ContentService { get; set; }

        /// <summary>
        /// Gets or sets the permission service object.
        /// </summary>
        public Jallavik.Cms.Settings.IPermissionManager PermissionService { get; set; }

        public IRequestInfoProvider RequestInfoProvider { get; set; }

        /// <summary>
        /// Stays unset when the factory lookup in the constructor throws, because that exception is
        /// swallowed.
        /// </summary>
        public IMessageService MessageService { get; set; }

        /// <summary>
        /// Filled in the same try block as MessageService and left unset in the same case; only
        /// Update writes to it.
        /// </summary>
        public ILogService LogService { get; set; }

        #endregion

        #region Constructor

        /// <summary>
        /// Initializes a new instance of the <see cref="ContentController"/> class.
        /// </summary>
        /// <param name="service">The service.</param>
        /// <param name="permissionManager">The permissionManager.</param>
        /// <param name="requestInfoProvider">The requestInfoProvider.</param>
        public ContentController(Content.IContentManager service, IPermissionManager permissionManager, IRequestInfoProvider requestInfoProvider)
        {
            // The three injected services are stored before the request-information line below,
            // which reads all three.
            ContentService = service;
            PermissionService = permissionManager;
            RequestInfoProvider = requestInfoProvider;
            // Gives the LoadList overloads a model to fill in place, so their else branch runs.
            ControllerModel = new ContentModel();

            // Both lookups share one try block, so if the message lookup throws, the log lookup
            // never runs.
            try
            {
                MessageService = ServiceFactory.Get<IMessageService>();
                LogService = ServiceFactory.Get<ILogService>();
            }
            catch (Exception)
            {
                // oops, messaging wasn't configured, just do nothing
            }
            // The chained assignment runs right to left. The permission manager gets the request
            // information first, and the content manager gets the same value. Edit later reads the
            // user id from the permission manager's copy.
            ContentService.RequestInformation = PermissionService.RequestInformation = RequestInfoProvider.GetRequestInformation();
        }
        #endregion

        /// <summary>
        /// Queries and returns content list for a specific taxonmy.
        /// </summary>
        /// <param name="taxonomyId">The taxonmy id of the content data being requested.</param>
        public virtual void GetTaxonomyList(long taxonomyId)
        {
            // The check sits outside the try, so an id of 0 or below reaches the caller as an
            // ArgumentException rather than as an error model.
            if (taxonomyId < 1)
            {
                throw new System.ArgumentException("invalid taxonomyId", "taxonomyId");
            }

            ContentModel model;
            try
            {
                ContentTaxonomyCriteria criteria = new ContentTaxonomyCriteria();
                // Builds a taxonomy criteria with this one id as its filter and passes it to the
                // same GetList used by the LoadList overloads.
                criteria.AddFilter(taxonomyId, false);
                List<ContentData> contentList = ContentService.GetList(criteria);
                model = new ContentModel { ContentList = contentList };
            }
            catch (Exception)
            {
                // The error text is looked up with the GetItem error key, so a failed taxonomy
                // query and a failed item read show the same message.
                model = new ContentModel
                {
                    Error = MessageService.GetMessage("Jallavik.Cms.Framework.UI.Controls.Controllers.ContentController.GetItem:Error")
                };
            }

            // Called on both paths, so views always receive either the list or the error model.
            this.UpdateViews(model);
        }
        /// <summary>
        /// Queries and returns content item details.
        /// </summary>
        /// <param name="contentId">The id of the content data being requested.</param>
        public virtual void GetItem(long contentId)
        {
            // Like GetTaxonomyList, the check is outside the try, so ids below 1 throw instead of
            // producing an error model.
            if (contentId < 1)
            {
                throw new System.ArgumentException("invalid contentId", "contentId");
            }

            ContentModel model;
            try
            {
                ContentData content = ContentService.GetItem(contentId, false);
                // The single item is wrapped in a one-element list so views can treat single and
                // list results the same way.
                model = new ContentModel { ContentList = new List<ContentData> { content } };
            }
            catch (Exception)
            {
                model = new ContentModel
                {
                    Error = MessageService.GetMessage("Jallavik.Cms.Framework.UI.Controls.Controllers.ContentController.GetItem:Error")
                };
            }

            this.UpdateViews(model);
        }
        /// <summary>
        /// Updates a content item.
        /// </summary>
        /// <param name="contentData">The content data to be updated.</param>
        public virtual void Update(ContentData contentData)
        {
            ContentModel model;
            try
            {
                // The model is built from the object Update returns, not from the argument passed
                // in.
                ContentData content = ContentService.Update(contentData);
                model = new ContentModel { ContentList = new List<ContentData> { content } };
                // This lookup passes a plain phrase as the key, where the other actions pass a
                // dotted key.
                ViewBag.Message = this.MessageService.GetMessage("Content Updated and Published");
            }
            catch (Exception ex)
            {
                // Update is the only action that logs: it writes the stack trace before building
                // the error model.
                LogService.WriteError(ex.StackTrace);
                model = new ContentModel
                {
                    Error = MessageService.GetMessage("Jallavik.Cms.Framework.UI.Controls.Controllers.ContentController.Update:Error")
                };
            }

            this.UpdateViews(model);
        }

        /// <summary>
        /// Saves a content item.
        /// </summary>
        /// <param name="contentData">The content data to be saved.</param>
        public virtual void Save(ContentData contentData)
        {
            ContentModel model;
            try
            {
                // As in Update, the view gets the object Save returns.
                ContentData content = ContentService.Save(contentData);
                model = new ContentModel { ContentList = new List<ContentData> { content } };
                // ViewBag.Message is set only on success; on failure the model's Error carries the
                // text instead.
                ViewBag.Message = this.MessageService.GetMessage("Jallavik.Cms.Framework.UI.Controls.Controllers.ContentController.Save:Confirmation");
            }
            catch (Exception)
            {
                model = new ContentModel
                {
                    Error = MessageService.GetMessage("Jallavik.Cms.Framework.UI.Controls.Controllers.ContentController.Save:Error")
                };
            }

            this.UpdateViews(model);
        }

        /// <summary>
        /// Deletes a content item.
        /// </summary>
        /// <param name="contentId">The id of the content data to be deleted.</param>
        public virtual void Delete(long contentId)
        {
            try
            {
                // Deleting does not check the id the way GetItem does; any rejection comes from
                // the content manager and lands in the catch.
                ContentService.Delete(contentId);
                // On success nothing is passed to UpdateViews; only ViewBag.Message changes.
                ViewBag.Message = this.MessageService.GetMessage("Jallavik.Cms.Framework.UI.Controls.Controllers.ContentController.Delete:Confirmation");
            }
            catch (Exception)
            {
                ContentModel model = new ContentModel
                {
                    Error = MessageService.GetMessage("Jallavik.Cms.Framework.UI.Controls.Controllers.ContentController.Delete:Error")
                };

                // Views are updated only on the failure path of Delete.
                this.UpdateViews(model);
            }
        }

        /// <summary>
        /// Retrieves a content item.
        /// </summary>
        /// <param name="contentId">The id of the content data to be edited.</param>
        public virtual void Edit(long contentId)
        {
            try
            {
                // if the user has permissions to edit this content
                long userId = PermissionService.RequestInformation.UserId;
                // Asks for Edit rights on this item for the current user, taken from the request
                // information set in the constructor.
                Jallavik.Cms.Settings.PermissionRequest permissionRequest = new PermissionRequest()
                {
                    ItemId = contentId,
                    UserId = userId,
                    RequestType = PermissionRequestType.Edit
                };

                // When permission is refused, the method returns without updating views or setting
                // a message.
                if (PermissionService.IsAllowed(permissionRequest))
                {
                    // The item is read before Checkout is called, so the model holds its state as
                    // it was before checkout.
                    ContentData content = ContentService.GetItem(contentId, false);
                    ContentModel model = new ContentModel 
                    { 
                        CanEdit = true,
                        ContentList = new List<ContentData> { content }
                    };

                    // If Checkout throws, the model built above is discarded and the catch sends
                    // the error model instead.
                    ContentService.Checkout(contentId);

                    this.UpdateViews(model);
                }
            }
            catch (Exception)
            {
                ContentModel model = new ContentModel
                {
                    Error = MessageService.GetMessage("Jallavik.Cms.Framework.UI.Controls.Controllers.ContentController.Edit:Error")
                };

                this.UpdateViews(model);
            }
        }

        /// <summary>
        /// Check out content.
        /// </summary>
        /// <param name="contentId">The id of the content data to be checked out.</param>
        public virtual void Checkout(long contentId)
        {
            ContentModel model;
            try
            {
                // Check-out runs before the read, so the view shows the item as it is after
                // check-out. If Checkout throws, the read is skipped.
                ContentService.Checkout(contentId);
                ContentData content = ContentService.GetItem(contentId, false);
                model = new ContentModel { ContentList = new List<ContentData> { content } };
                ViewBag.Message = this.MessageService.GetMessage("Jallavik.Cms.Framework.UI.Controls.Controllers.ContentController.Checkout:Confirmation");
            }
            catch (Exception)
            {
                model = new ContentModel
                {
                    Error = MessageService.GetMessage("Jallavik.Cms.Framework.UI.Controls.Controllers.ContentController.Checkout:Error")
                };
            }

            this.UpdateViews(model);
        }

        /// <summary>
        /// Check in content
        /// </summary>
        /// <param name="contentId">The id of the content data to be checked in.</param>
        public virtual void CheckIn(long contentId)
        {
            ContentModel model;
            try
            {
                // Same order as Checkout: change the state first, then re-read the item so the
                // view reflects the change.
                ContentService.CheckIn(contentId);
                ContentData content = ContentService.GetItem(contentId, false);
                model = new ContentModel { ContentList = new List<ContentData> { content } };
                ViewBag.Message = this.MessageService.GetMessage("Jallavik.Cms.Framework.UI.Controls.Controllers.ContentController.CheckIn:Confirmation");
            }
            catch (Exception)
            {
                model = new ContentModel
                {
                    Error = MessageService.GetMessage("Jallavik.Cms.Framework.UI.Controls.Controllers.ContentController.CheckIn:Error")
                };
            }

            this.UpdateViews(model);
        }

        /// <summary>
        /// Cancel the checkout operation.
        /// </summary>
        /// <param name="contentId">The id of the content data to be cancelled.</param>
        public virtual void Cancel(long contentId)
        {
            ContentModel model;
            try
            {
                // Cancels the checkout and re-reads the item. Unlike Checkout and CheckIn, no
                // confirmation message is set on success.
                ContentService.Cancel(contentId);
                ContentData content = ContentService.GetItem(contentId, false);
                model = new ContentModel { ContentList = new List<ContentData> { content } };
            }
            catch (Exception)
            {
                model = new ContentModel
                {
                    Error = MessageService.GetMessage("Jallavik.Cms.Framework.UI.Controls.Controllers.ContentController.Cancel:Error")
                };
            }

            this.UpdateViews(model);
        }

        #region Load List

        /// <summary>
        /// Fetches a list of content data.
        /// </summary>
        /// <param name="filters">The filters.</param>
        /// <param name="paging">The paging information.</param>
        /// <param name="orderBy">The ordering field.</param>
        /// <param name="orderDirection">The ordering direction.</param>
        /// <param name="ReturnMetada">Whether or not metadata should be returned.</param>
        public void LoadList(List<ICriteriaFilter<ContentProperty>> filters, PagingInfo paging, ContentProperty orderBy, Jallavik.Cms.Common.EkEnumeration.OrderByDirection orderDirection, bool ReturnMetada)
        {
            // Plain content criteria. Each filter's value first goes through TransformFilterValue,
            // so list operators get a list of strings.
            Content.ContentCriteria criteria = new Content.ContentCriteria();
            filters.ForEach(filter => criteria.AddFilter(filter.Field, filter.Operator, TransformFilterValue(filter)));
            
            // Ordering, paging and the metadata flag are copied onto the criteria before GetList
            // runs.
            criteria.OrderByDirection = orderDirection;
            criteria.OrderByField = orderBy;
            criteria.PagingInfo = paging;
            criteria.ReturnMetadata = ReturnMetada;

            // Nothing here catches exceptions, so a failing query reaches the caller rather than
            // becoming an error model.
            List<ContentData> contentList = this.ContentService.GetList(criteria);

            // With no model, a new one is built and sent. Otherwise the existing model is changed
            // in place and sent again, so anything else it holds, such as CanEdit or Error, is
            // kept.
            if (this.ControllerModel == null)
            {
                ContentModel model = new ContentModel
                {
                    ContentList = contentList, 
                };

                // The paging totals are read after GetList, from the same PagingInfo object handed
                // to the criteria. CurrentPage becomes a zero-based index, so page 3 gives
                // CurrentPageIndex 2.
                model.ModelPageInfo.CurrentPageIndex = paging.CurrentPage - 1;
                model.ModelPageInfo.PageCount = paging.TotalPages;
                model.ModelPageInfo.ResultCount = paging.TotalRecords;
                model.ModelPageInfo.ResultsPerPage = paging.RecordsPerPage;

                this.UpdateViews(model);
            }
            else
            {
                // Replaces the list and paging fields of the shared model and keeps its other
                // fields.
                this.ControllerModel.ContentList = contentList;
                this.ControllerModel.ModelPageInfo.CurrentPageIndex = paging.CurrentPage - 1;
                this.ControllerModel.ModelPageInfo.PageCount = paging.TotalPages;
                this.ControllerModel.ModelPageInfo.ResultCount = paging.TotalRecords;
                this.ControllerModel.ModelPageInfo.ResultsPerPage = paging.RecordsPerPage;

                this.UpdateViews(this.ControllerModel);
            }
        }

        /// <summary>
        /// Taxonomy overload: content filters and taxonomy filters go into one
        /// ContentTaxonomyCriteria, so both sets apply to the same query.
        /// </summary>
        public void LoadList(List<ICriteriaFilter<ContentProperty>> filters, List<ICriteriaFilter<ContentTaxonomyProperty>> taxonomyFilters, PagingInfo paging, ContentProperty orderBy, Jallavik.Cms.Common.EkEnumeration.OrderByDirection orderDirection, bool ReturnMetada)
        {
            ContentTaxonomyCriteria criteria = new ContentTaxonomyCriteria();
            filters.ForEach(filter => criteria.AddFilter(filter.Field, filter.Operator, TransformFilterValue(filter)));
            // Taxonomy filters use the four-argument AddFilter with false as the last argument;
            // the content filters above use the three-argument form.
            taxonomyFilters.ForEach(filter => criteria.AddFilter(filter.Field, filter.Operator, TransformFilterValue(filter), false));

            criteria.OrderByDirection = orderDirection;
            criteria.OrderByField = orderBy;
            criteria.PagingInfo = paging;
            criteria.ReturnMetadata = ReturnMetada;

            List<ContentData> contentList = this.ContentService.GetList(criteria);

            // Same null-or-reuse handling of the model as the plain overload.
            if (this.ControllerModel == null)
            {
                ContentModel model = new ContentModel
                {
                    ContentList = contentList,
                };

                model.ModelPageInfo.CurrentPageIndex = paging.CurrentPage - 1;
                model.ModelPageInfo.PageCount = paging.TotalPages;
                model.ModelPageInfo.ResultCount = paging.TotalRecords;
                model.ModelPageInfo.ResultsPerPage = paging.RecordsPerPage;

                this.UpdateViews(model);
            }
            else
            {
                this.ControllerModel.ContentList = contentList;
                this.ControllerModel.ModelPageInfo.CurrentPageIndex = paging.CurrentPage - 1;
                this.ControllerModel.ModelPageInfo.PageCount = paging.TotalPages;
                this.ControllerModel.ModelPageInfo.ResultCount = paging.TotalRecords;
                this.ControllerModel.ModelPageInfo.ResultsPerPage = paging.RecordsPerPage;

                this.UpdateViews(this.ControllerModel);
            }
        }

        /// <summary>
        /// Collection overload: content filters and collection filters go into one
        /// ContentCollectionCriteria.
        /// </summary>
        public void LoadList(List<ICriteriaFilter<ContentProperty>> filters, List<ICriteriaFilter<ContentCollectionProperty>> collectionFilters, PagingInfo paging, ContentProperty orderBy, Jallavik.Cms.Common.EkEnumeration.OrderByDirection orderDirection, bool ReturnMetada)
        {
            ContentCollectionCriteria criteria = new ContentCollectionCriteria();
            filters.ForEach(filter => criteria.AddFilter(filter.Field, filter.Operator, TransformFilterValue(filter)));
            // Collection filters use the same three-argument AddFilter and value transform as the
            // content filters.
            collectionFilters.ForEach(filter => criteria.AddFilter(filter.Field, filter.Operator, TransformFilterValue(filter)));

            criteria.OrderByDirection = orderDirection;
            criteria.OrderByField = orderBy;
            criteria.PagingInfo = paging;
            criteria.ReturnMetadata = ReturnMetada;

            List<ContentData> contentList = this.ContentService.GetList(criteria);

            // Same null-or-reuse handling of the model as the plain overload.
            if (this.ControllerModel == null)
            {
                ContentModel model = new ContentModel
                {
                    ContentList = contentList,
                };

                model.ModelPageInfo.CurrentPageIndex = paging.CurrentPage - 1;
                model.ModelPageInfo.PageCount = paging.TotalPages;
                model.ModelPageInfo.ResultCount = paging.TotalRecords;
                model.ModelPageInfo.ResultsPerPage = paging.RecordsPerPage;

                this.UpdateViews(model);
            }
            else
            {
                this.ControllerModel.ContentList = contentList;
                this.ControllerModel.ModelPageInfo.CurrentPageIndex = paging.CurrentPage - 1;
                this.ControllerModel.ModelPageInfo.PageCount = paging.TotalPages;
                this.ControllerModel.ModelPageInfo.ResultCount = paging.TotalRecords;
                this.ControllerModel.ModelPageInfo.ResultsPerPage = paging.RecordsPerPage;

                this.UpdateViews(this.ControllerModel);
            }
        }

        /// <summary>
        /// Shapes a filter value for AddFilter. For the two list operators, the comma-separated
        /// string becomes a List&lt;string&gt;; for every other operator the raw string passes
        /// through unchanged.
        /// </summary>
        private object TransformFilterValue<T>(ICriteriaFilter<T> filter)
        {
            switch (filter.Operator)
            {
                case CriteriaFilterOperator.EqualToList:
                    // Splitting with RemoveEmptyEntries drops empty pieces without trimming:
                    // "5,,7," gives ["5", "7"], but "5, 7" gives ["5", " 7"].
                    return filter.Value.Split(new[] { ',' }, System.StringSplitOptions.RemoveEmptyEntries).ToList();
                case CriteriaFilterOperator.NotEqualToList:
                    // NotEqualToList is split exactly the same way as EqualToList.
                    return filter.Value.Split(new[] { ',' }, System.StringSplitOptions.RemoveEmptyEntries).ToList();
                default:
                    // For any other operator the string goes through unchanged, even if it
                    // contains commas.
                    return filter.Value;
            }
        }

        /// <summary>
        /// Metadata overload: content filters go through TransformFilterValue, while metadata
        /// filter values are passed raw and never split into lists.
        /// </summary>
        public void LoadList(List<ICriteriaFilter<ContentProperty>> filters, List<IContentMetadataFilter> metadataFilters, PagingInfo paging, ContentProperty orderBy, Jallavik.Cms.Common.EkEnumeration.OrderByDirection orderDirection, bool ReturnMetada)
        {
            ContentMetadataCriteria criteria = new ContentMetadataCriteria();
            filters.ForEach(filter => criteria.AddFilter(filter.Field, filter.Operator, TransformFilterValue(filter)));
            metadataFilters.ForEach(filter =>
                {
                    // A non-empty TypeName takes precedence; TypeId is used only when the name is
                    // null or empty.
                    if (!string.IsNullOrEmpty(filter.TypeName))
                    {
                        criteria.AddFilter(filter.TypeName, filter.Operator, filter.Value);
                    }
                    else
                    {
                        criteria.AddFilter(filter.TypeId, filter.Operator, filter.Value);
                    }
                });

            criteria.OrderByDirection = orderDirection;
            criteria.OrderByField = orderBy;
            criteria.PagingInfo = paging;
            criteria.ReturnMetadata = ReturnMetada;

            List<ContentData> contentList = this.ContentService.GetList(criteria);

            // Same null-or-reuse handling of the model as the plain overload.
            if (this.ControllerModel == null)
            {
                ContentModel model = new ContentModel
                {
                    ContentList = contentList,
                };

                model.ModelPageInfo.CurrentPageIndex = paging.CurrentPage - 1;
                model.ModelPageInfo.PageCount = paging.TotalPages;
                model.ModelPageInfo.ResultCount = paging.TotalRecords;
                model.ModelPageInfo.ResultsPerPage = paging.RecordsPerPage;

                this.UpdateViews(model);
            }
            else
            {
                this.ControllerModel.ContentList = contentList;
                this.ControllerModel.ModelPageInfo.CurrentPageIndex = paging.CurrentPage - 1;
                this.ControllerModel.ModelPageInfo.PageCount = paging.TotalPages;
                this.ControllerModel.ModelPageInfo.ResultCount = paging.TotalRecords;
                this.ControllerModel.ModelPageInfo.ResultsPerPage = paging.RecordsPerPage;

                this.UpdateViews(this.ControllerModel);
            }
        }

        /// <summary>
        /// Shorter form of the plain overload that always sets ReturnMetadata to false.
        /// </summary>
        public void LoadList(List<ICriteriaFilter<ContentProperty>> filters, PagingInfo paging, ContentProperty orderBy, Jallavik.Cms.Common.EkEnumeration.OrderByDirection orderDirection)
        {
            Content.ContentCriteria criteria = new Content.ContentCriteria();
            filters.ForEach(filter => criteria.AddFilter(filter.Field, filter.Operator, TransformFilterValue(filter)));

            criteria.OrderByDirection = orderDirection;
            criteria.OrderByField = orderBy;
            criteria.PagingInfo = paging;
            // Fixed to false here, where the longer plain overload takes the value from its
            // caller.
            criteria.ReturnMetadata = false;

            List<ContentData> contentList = this.ContentService.GetList(criteria);

            // Same null-or-reuse handling of the model as the other overloads.
            if (this.ControllerModel == null)
            {
                ContentModel model = new ContentModel
                {
                    ContentList = contentList,
                };

                model.ModelPageInfo.CurrentPageIndex = paging.CurrentPage - 1;
                model.ModelPageInfo.PageCount = paging.TotalPages;
                model.ModelPageInfo.ResultCount = paging.TotalRecords;
                model.ModelPageInfo.ResultsPerPage = paging.RecordsPerPage;

                this.UpdateViews(model);
            }
            else
            {
                this.ControllerModel.ContentList = contentList;
                this.ControllerModel.ModelPageInfo.CurrentPageIndex = paging.CurrentPage - 1;
                this.ControllerModel.ModelPageInfo.PageCount = paging.TotalPages;
                this.ControllerModel.ModelPageInfo.ResultCount = paging.TotalRecords;
                this.ControllerModel.ModelPageInfo.ResultsPerPage = paging.RecordsPerPage;

                this.UpdateViews(this.ControllerModel);
            }
        }

        #endregion
    }
}
