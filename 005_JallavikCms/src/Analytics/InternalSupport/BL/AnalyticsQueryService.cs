/*
 * Front end for business-analytics reports. It creates query-request objects pre-filled with broad
 * defaults, checks them, and forwards report-name, report and summary-refresh calls to a query
 * data-access object. Calls are forwarded only when report access is enabled for the request. The
 * data-access object comes lazily from QueryDalFactory and may be a provider-backed wrapper or the
 * direct SQL implementation. Data-access failures are logged through EkException and replaced by
 * an ApplicationException; when reports are disabled, the list methods return empty lists and
 * UpdateReportData does nothing. Requests built by the Create methods already carry the dates,
 * paging, sort order and -1 sentinels that the data-access layer reads.
 */
#region Using

using System;

using Jallavik.Cms.Analytics.InternalSupport.DAL;
using Jallavik.Cms.Analytics.InternalSupport.DTO;
using Jallavik.Cms.Common;
using Jallavik.Cms.Framework.Analytics.BusinessAnalytics;

#endregion

namespace Jallavik.Cms.Analytics.InternalSupport.BL
{
    /// <summary>
    /// Analytics Query Service
    /// </summary>
    public class AnalyticsQueryService: IAnalyticsQueryService, ICmsObject
    {
        #region Constructor

        /// <summary>
        /// Constructor
        /// </summary>
        public AnalyticsQueryService()
        {
        }

        /// <summary>
        /// Constructor
        /// </summary>
        public AnalyticsQueryService(EkRequestInformation requestInformation)
        {
            // Goes through the setter; null here means request information is fetched lazily on
            // first read.
            RequestInformation = requestInformation;
        }
        #endregion


        #region Members

        private EkRequestInformation _requestInformation = null;
        /// <summary>
        /// Gets/Sets the EkRequestInformation object
        /// </summary>
        public EkRequestInformation RequestInformation
        {
            get
            {
                // Cached after the first successful fetch; a null result is fetched again on the
                // next read.
                if (_requestInformation == null)
                {
                    _requestInformation = ObjectFactory.GetRequestInfoProvider().GetRequestInformation();
                }
                return _requestInformation;
            }

            set
            {
                _requestInformation = value;
            }
        }


        private IBusinessAnalyticsQueryDal _businessAnalyticsQueryDal = null;
        /// <summary>
        /// Gets/Sets IBusinessAnalyticsQueryDal object
        /// </summary>
        public IBusinessAnalyticsQueryDal BusinessAnalyticsQueryDal
        {
            get
            {
                if (_businessAnalyticsQueryDal == null)
                {
                    // The factory receives the request information current at first use; replacing
                    // RequestInformation later does not rebuild an existing data-access object.
                    _businessAnalyticsQueryDal = QueryDalFactory.CreateQueryDal(RequestInformation);
                }
                return _businessAnalyticsQueryDal;
            }

            set
            {
                _businessAnalyticsQueryDal = value;
            }
        }

        #endregion


        #region Public Methods

        /// <summary>
        /// Gets a list of available report names
        /// </summary>
        public System.Collections.Generic.IList<String> GetReportNameList()
        {
            try
            {
                if (AreBusinessAnalyticsAllowed())
                {
                    return BusinessAnalyticsQueryDal.GetReportNameList(); 
                }
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                EkException.ThrowException(new ApplicationException("Business Analytics GetReportNameList Failed (see the Windows event log for details)"));
            }

            // Reached when reports are disabled, so callers get an empty list rather than null.
            return new System.Collections.Generic.List<String>();
        }

        /// <summary>
        /// Update the query request; for content report requests the language-id must be initialized separately
        /// </summary>
        protected IAnalyticsQueryRequest InitializeAnalyticsQueryRequest(IAnalyticsQueryRequest queryObject)
        {
            // The range 1900-01-01 00:00:00 to 9999-12-31 23:59:59 covers every event unless the
            // caller narrows it; both values fit the SQL DateTime type used for @eventFromDate and
            // @eventToDate.
            queryObject.EventStartDate = new DateTime(1900, 01, 01, 00, 00, 00);
            queryObject.EventEndDate = new DateTime(9999, 12, 31, 23, 59, 59);
            // Descending is the default; AddStandardQueryParameters sends @sortAscending as 0 for
            // anything other than Ascending.
            queryObject.OrderByDirection = EkEnumeration.OrderByDirection.Descending;
            // PagingInfo must not be null, because AddStandardQueryParameters reads RecordsPerPage
            // and CurrentPage from it.
            queryObject.PagingInfo = new PagingInfo();
            // -1 means no site was chosen; ValidateRequestObject in the data-access layer replaces
            // it with GetSiteId().
            queryObject.SiteId = -1;
            
            if (RequestInformation != null)
            {
                // Without request information the user id keeps its default value.
                queryObject.UserId = RequestInformation.UserId;
            }

            return queryObject;
        }

        /// <summary>
        /// Create a query request object and return it to the caller
        /// </summary>
        public IAnalyticsQueryRequest CreateQueryRequest()
        {
            IAnalyticsQueryRequest queryObject = new AnalyticsQueryRequest();
            return InitializeAnalyticsQueryRequest(queryObject);
        }

        /// <summary>
        /// Create a content-query request object and return it to the caller
        /// </summary>
        public IContentQueryRequest CreateContentQueryRequest()
        {
            IContentQueryRequest queryObject = new ContentQueryRequest();
            // InitializeAnalyticsQueryRequest returns the same ContentQueryRequest instance, so
            // the cast gives back that object with the shared defaults applied.
            queryObject = InitializeAnalyticsQueryRequest(queryObject) as IContentQueryRequest;
            // A folder or taxonomy id of -1 keeps AddOptionalContentQueryParameters from adding
            // that filter; LanguageId stays -1 only when there is no request information.
            queryObject.FolderId = -1;
            queryObject.TaxonomyId = -1;
            queryObject.LanguageId = -1;
            
            if (RequestInformation != null)
            {
                queryObject.LanguageId = RequestInformation.ContentLanguage;
            }

            return queryObject;
        }

        /// <summary>
        /// Generate a report
        /// </summary>
        public System.Collections.Generic.IList<IAnalyticsEventItem> GetList(IAnalyticsQueryRequest queryRequest)
        {
            if (queryRequest == null || !(queryRequest is IAnalyticsQueryRequest))
            {
                // A null request is rejected before the try, so the caller sees an argument
                // exception and not the ApplicationException used for data-access failures.
                throw new ArgumentNullException("Must pass a valid IAnalyticsQueryRequest object");
            }

            if (queryRequest == null)
            {
                throw new ArgumentException("Must pass a valid IAnalyticsQueryRequest object");
            }

            // The report name is required here and is checked again by ValidateRequestObject in
            // the data-access layer.
            if (queryRequest.ReportName == null || queryRequest.ReportName.Length == 0)
            {
                throw new ArgumentException("Must pass a valid report name");
            }

            try
            {
                if (AreBusinessAnalyticsAllowed())
                {
                    // The argument's declared type is IAnalyticsQueryRequest, so this resolves to
                    // the general GetList overload of the data-access object even when the object
                    // is really a content request.
                    return BusinessAnalyticsQueryDal.GetList(queryRequest);
                }
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                EkException.ThrowException(new ApplicationException("Business Analytics GetList Failed (see the Windows event log for details)"));
            }

            // Empty list when reports are disabled.
            return new System.Collections.Generic.List<IAnalyticsEventItem>();
        }

        /// <summary>
        /// Generate a content report
        /// </summary>
        public System.Collections.Generic.IList<IContentEventItem> GetList(IContentQueryRequest queryRequest)
        {
            if (queryRequest == null)
            {
                // Same ordering as the general overload: argument errors are raised before the
                // try.
                throw new ArgumentNullException("Must pass a valid IContentRequest object");
            }

            if (queryRequest == null)
            {
                throw new ArgumentException("Must pass a valid IContentRequest object");
            }

            if (queryRequest.ReportName == null || queryRequest.ReportName.Length == 0)
            {
                throw new ArgumentException("Must pass a valid report name");
            }

            try
            {
                if (AreBusinessAnalyticsAllowed())
                {
                    // Resolves to the content overload, which adds folder, taxonomy and language
                    // filters and returns fully populated content items.
                    return BusinessAnalyticsQueryDal.GetList(queryRequest);
                }
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                EkException.ThrowException(new ApplicationException("Business Analytics GetList Failed (see the Windows event log for details)"));
            }

            return new System.Collections.Generic.List<IContentEventItem>();
        }

        /// <summary>
        /// Refresh content report data
        /// </summary>
        public void UpdateReportData(string eventName, DateTime eventDate)
        {
            // Only the name is checked; the date is passed through unchanged.
            if (string.IsNullOrEmpty(eventName))
            {
                throw new ArgumentException("Must pass a valid event name");
            }

            try
            {
                if (AreBusinessAnalyticsAllowed())
                {
                    // Asks the data-access layer to rebuild the summary data that reports read for
                    // this event name and date.
                    BusinessAnalyticsQueryDal.UpdateReportData(eventName, eventDate);
                }
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                EkException.ThrowException(new ApplicationException("Business Analytics UpdateReportData Failed (see the Windows event log for details)"));
            }
        }
        #endregion


        #region Protected Methods

        protected bool AreBusinessAnalyticsAllowed()
        {
            // Report reading uses EnableBusinessAnalyticsEventReports, separate from the storage
            // flag, so the two can be switched on independently.
            return RequestInformation.EnableBusinessAnalyticsEventReports;
        }

        #endregion
    }
}
