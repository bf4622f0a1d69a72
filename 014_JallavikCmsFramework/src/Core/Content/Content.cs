/*
 * Wraps a lazily created IContentManager so callers can add, update, delete, fetch and list
 * content items through a CmsApi-derived class. Each public method forwards its arguments to the
 * service. Any exception is logged through EkException.LogException and then rethrown unchanged,
 * so callers still see the original failure. The service is obtained from ObjectFactory on first
 * use, using the current RequestInformation, and is then reused for the life of the instance.
 */
using System;
using System.Collections.Generic;


using Jallavik.Cms.Common;
using Jallavik.Cms.Content;

namespace Jallavik.Cms.Framework.Core.Content
{
    /// <summary>
    /// Marked obsolete and hidden from editor completion; the attribute message names the type that
    /// replaces it.
    /// </summary>
    [System.Obsolete("Use Jallavik.Cms.Framework.Content.ContentManager"), System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
    public class Content : CmsApi<Content>
    {
        /// <summary>
        /// Content Service
        /// </summary>
        private IContentManager _contentService;

        #region Constructors

        public Content()
        {
        }

        /// <summary>
        /// This constructor is used to determine where to retrieve data from, such as
        /// from a cached copy, from staging, or live.
        /// </summary>
        /// <param name="mode"></param>
        public Content(EkEnumeration.ApiAccessMode mode)
            : base(mode)
        {
        }

        #endregion

        #region Public

        #region Properties

        /// <summary>
        /// Gets the content service.
        /// </summary>
        protected IContentManager ContentService
        {
            get
            {
                // ObjectFactory is called only on the first access to ContentService, and every
                // later call on this instance reuses that same service object.
                if (_contentService == null)
                {
                    _contentService = ObjectFactory.GetContent(this.RequestInformation);
                }
                return _contentService;
            }
        }

        #endregion

        #region Methods

        public void Add(ContentData contentData)
        {
            try
            {
                this.ContentService.Add(contentData);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                // A bare throw keeps the original stack trace after logging; every method below
                // uses the same log-and-rethrow pattern.
                throw;
            }
        }

        public void Update(ContentData contentData)
        {
            try
            {
                this.ContentService.Update(contentData);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        public void Delete(long contentId)
        {
            try
            {
                this.ContentService.Delete(contentId);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        public ContentData GetItem(long contentId)
        {
            try
            {
                // The second argument is fixed to false, so this wrapper gives no way to pass true
                // to the service's GetItem.
                return this.ContentService.GetItem(contentId, false);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        public List<ContentData> GetList(Criteria<ContentProperty> criteria)
        {
            try
            {
                // The criteria object is handed to the service as is; this wrapper adds no
                // filtering of its own.
                return ContentService.GetList(criteria);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        #endregion

        #endregion
    }
}
