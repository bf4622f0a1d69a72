namespace Jallavik.Cms.Framework.UI.Controls
{
    using Jallavik.Cms.Common;
    using Jallavik.Cms.Content;
    using Jallavik.Cms.Framework.UI.Controllers;
    using Jallavik.Cms.Framework.UI.Models;
    using System;
    using System.Collections.Generic;
    using System.ComponentModel;
    using System.Web.UI;

    /// <summary>
    /// Provides the source for ContentModel.
    /// </summary>
    public class ContentModelSource : CriteriaModelSourceBase<IContentController, ContentModel, ContentProperty, ContentFilter>
    {
        /// <summary>
        /// The key used to store content data in the ViewState.
        /// </summary>
        protected const string ModelCacheKey = "ContentModelSource";
        private bool _ReturnMetadata;

        /// <summary>
        /// Gets the ContentModel data.
        /// </summary>
        protected ContentModel Model
        {
            get
            {
                // A missing entry is created and stored at once, so callers never see null and
                // later mutations land on the instance held in ViewState.
                var model = (ContentModel)ViewState[ModelCacheKey];
                if (model == null)
                {
                    // A fresh model always carries a PageInfo, so ModelPageInfo can be
                    // dereferenced without a null check.
                    model = new ContentModel { ModelPageInfo = new PageInfo() };
                    ViewState[ModelCacheKey] = model;
                }

                return model;
            }

            // Assigning the same instance back (as LoadData does) re-stores it under the key so
            // the changes made this request are persisted.
            set { ViewState[ModelCacheKey] = value; }
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="ContentModelSource" /> class.
        /// </summary>
        public ContentModelSource()
        {
            TaxonomyFilters = new List<ContentTaxonomyFilter>();
            CollectionFilters = new List<ContentCollectionFilter>();
            MetadataFilters = new List<ContentMetadataFilter>();
            ContentFilters = new List<ContentFilter>();
        }

        /// <summary>
        /// Raises the <see cref="E:System.Web.UI.Control.Init" /> event.
        /// </summary>
        /// <param name="sender">The source of the event.</param>
        /// <param name="e">An <see cref="T:System.EventArgs">EventArgs</see> object that contains the event data.</param>
        protected override void OnInitComplete(object sender, EventArgs e)
        {
            // The getter never returns null, so this block always runs.
            if (Model != null)
            {
                // Page size comes from the Paging settings on every request, overriding whatever
                // the persisted model held.
                Model.ModelPageInfo.ResultsPerPage = Paging.RecordsPerPage;

                // The controller and this source must share the one model instance so results
                // written by the controller are what gets persisted.
                Controller.ControllerModel = Model;
                PageInfo = Model.ModelPageInfo;
            }

            base.OnInitComplete(sender, e);
        }

       /// <summary>
        /// Raises the<see cref="E:System.Web.UI.Control.Load" /> event.
        /// </summary>
        /// <param name="e">The<see cref="EventArgs"/> object that contains the event data.</param>
        protected override void OnLoad(EventArgs e)
        {
            // On postback ViewState has been restored after init, so the model is rebound here to
            // pick up the persisted page index and counts.
            if (Page.IsPostBack)
            {
                Model.ModelPageInfo.ResultsPerPage = Paging.RecordsPerPage;

                Controller.ControllerModel = Model;
                PageInfo = Model.ModelPageInfo;
            }

            base.OnLoad(e);
        }

        /// <summary>
        /// Gets the filters used to define the source content.
        /// </summary>
        [PersistenceMode(PersistenceMode.InnerProperty)]
        [EditorBrowsable(EditorBrowsableState.Always)]
        [Browsable(true)]
        public List<ContentFilter> ContentFilters { get; private set; }

        /// <summary>
        /// Gets the taxonomy filters used to define the source content.
        /// </summary>
        [EditorBrowsable(EditorBrowsableState.Always)]
        [PersistenceMode(PersistenceMode.InnerProperty)]
        [Browsable(true)]
        public List<ContentTaxonomyFilter> TaxonomyFilters { get; private set; }

        /// <summary>
        /// Gets the collection filters used to define the source content.
        /// </summary>
        [Browsable(true)]
        [PersistenceMode(PersistenceMode.InnerProperty)]
        [EditorBrowsable(EditorBrowsableState.Always)]
        public List<ContentCollectionFilter> CollectionFilters { get; private set; }

        /// <summary>
        /// Gets the filters used to define the source content.
        /// </summary>
        [EditorBrowsable(EditorBrowsableState.Never)]
        [PersistenceMode(PersistenceMode.InnerProperty)]
        [Browsable(false)]
        public List<CriteriaFilter<ContentProperty>> Filters { get; private set; }

        /// <summary>
        /// Gets the filters used to define the source content.
        /// </summary>
        [EditorBrowsable(EditorBrowsableState.Always)]
        [Browsable(true)]
        [PersistenceMode(PersistenceMode.InnerProperty)]
        public List<ContentMetadataFilter> MetadataFilters { get; private set; }

        /// <summary>
        /// Gets or sets whether or not the response should include metadata.
        /// </summary>
        [PersistenceMode(PersistenceMode.Attribute)]
        [EditorBrowsable(EditorBrowsableState.Always)]
        [Browsable(true)]
        public bool ReturnMetadata
        {
            get
            {
                return this._ReturnMetadata;
            }

            set
            {
                this._ReturnMetadata = value;
            }
        }
        
        /// <summary>
        /// Triggers loading the source content.
        /// </summary>
        public override void LoadData()
        {
            // Child controls are loaded before paging is read, so their settings are in place when
            // the query is built.
            LoadControls();

            // The model stores a zero-based page index while PagingInfo is one-based: index 0
            // becomes page 1.
            var pagingInfo = new PagingInfo
            {
                RecordsPerPage = Model.ModelPageInfo.ResultsPerPage,
                CurrentPage = Model.ModelPageInfo.CurrentPageIndex + 1,
            };

            // The conversions only widen each list to the interface type the controller overloads
            // expect; the filter objects are the same.
            var contentFilters = this.ContentFilters.ConvertAll(new Converter<ContentFilter, ICriteriaFilter<ContentProperty>>(i => i));
            var taxonomyFilters = this.TaxonomyFilters.ConvertAll(new Converter<ContentTaxonomyFilter, ICriteriaFilter<ContentTaxonomyProperty>>(i => i));
            var collectionFilters = this.CollectionFilters.ConvertAll(new Converter<ContentCollectionFilter, ICriteriaFilter<ContentCollectionProperty>>(i => i));
            var metadataFilters = this.MetadataFilters.ConvertAll(new Converter<ContentMetadataFilter, IContentMetadataFilter>(i => i));

            // Taxonomy, collection and metadata filters are mutually exclusive; ContentFilters may
            // be combined with any one of them.
            long filtersUsed = 0;
            if (taxonomyFilters.Count > 0)
            {
                ++filtersUsed;
            }

            if (collectionFilters.Count > 0)
            {
                ++filtersUsed;
            }

            if (metadataFilters.Count > 0)
            {
                ++filtersUsed;
            }

            // Two or more non-empty filter sets, for example taxonomy and metadata, fail here
            // before any query runs.
            if (filtersUsed > 1)
            {
                throw new InvalidOperationException(
                    "Only 1 of the following filtersets can be used: MetadataFilters, TaxonomyFilters, CollectionFilters.  The default ContentFilters can be used in conjunction with any of the others.");
            }

            // With all three sets empty, only ContentFilters apply through the last overload.
            if (taxonomyFilters.Count > 0)
            {
                Controller.LoadList(contentFilters, taxonomyFilters, pagingInfo, OrderByField, OrderByDirection, this.ReturnMetadata);
            }
            else if (collectionFilters.Count > 0)
            {
                Controller.LoadList(contentFilters, collectionFilters, pagingInfo, OrderByField, OrderByDirection, this.ReturnMetadata);
            }
            else if (metadataFilters.Count > 0)
            {
                Controller.LoadList(contentFilters, metadataFilters, pagingInfo, OrderByField, OrderByDirection, this.ReturnMetadata);
            }
            else
            {
                Controller.LoadList(contentFilters, pagingInfo, OrderByField, OrderByDirection, this.ReturnMetadata);
            }

            // The controller may adjust the page, for example when the requested page is past the
            // end, so the index is read back and converted to zero-based: page 3 becomes index 2.
            Model.ModelPageInfo.CurrentPageIndex = pagingInfo.CurrentPage - 1;
            Model.ModelPageInfo.ResultCount = pagingInfo.TotalRecords;

            // Pagers are updated after the page index and total are written so they render the
            // final values.
            Pagers.ForEach(p => p.SetPageInfo(Model.ModelPageInfo));
            // Re-stores the model in ViewState so the updated paging survives the postback.
            Model = Model;
        }
    }
}
