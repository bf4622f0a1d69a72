/*
 * Builds analytics event records from the current request and stores them through a data-access
 * object, but only when event storage is enabled for the request. The request information and the
 * data-access object are both created on first read; the data-access object comes from
 * EventDalFactory and is given the request information. Either one can be replaced through its
 * setter. The string Log overloads chain down to one that fills a fresh record from
 * CreateAnalyticsEventData. That record goes to Log(IAnalyticsEventData), which validates it,
 * checks the storage switch and hands any storage failure to EkException.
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
    /// Analytics Event Service
    /// </summary>
    public class AnalyticsEventService: IAnalyticsEventService, ICmsObject
    {
        #region Constructor

        /// <summary>
        /// Constructor
        /// </summary>
        public AnalyticsEventService()
        {
        }

        /// <summary>
        /// Constructor
        /// </summary>
        public AnalyticsEventService(EkRequestInformation requestInformation)
        {
            // Goes through the property setter, so passing null just leaves the getter to fetch
            // request information from the provider on the next read.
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
                // The value is fetched once and cached; if the provider returns null, every later
                // read asks the provider again.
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


        private IBusinessAnalyticsEventDal _businessAnalyticsEventDal = null;
        /// <summary>
        /// Gets/Sets IBusinessAnalyticsEventDal object
        /// </summary>
        public IBusinessAnalyticsEventDal BusinessAnalyticsEventDal
        {
            get
            {
                if (_businessAnalyticsEventDal == null)
                {
                    // The data-access object captures the request information current at this
                    // moment, so replacing RequestInformation afterwards does not reach a
                    // data-access object that already exists.
                    _businessAnalyticsEventDal = EventDalFactory.CreateEventDal(RequestInformation);
                }
                return _businessAnalyticsEventDal;
            }

            set
            {
                _businessAnalyticsEventDal = value;
            }
        }
        #endregion


        #region Public Methods

        /// <summary>
        /// Create an analytics event data object and return it to the caller
        /// </summary>
        public IAnalyticsEventData CreateAnalyticsEventData()
        {
            IAnalyticsEventData eventObject = new AnalyticsEventData();
            // One occurrence stamped with the current UTC time is the default; the string Log
            // overloads overwrite EventCount with the caller's count.
            eventObject.EventCount = 1;
            eventObject.EventDate = DateTime.UtcNow;
            // -1 marks the site as not chosen; BusinessAnalyticsEventDal.Log replaces it with
            // GetSiteId() before saving.
            eventObject.SiteId = -1;

            // Without request information the language, user and visitor fields keep their
            // defaults.
            if (RequestInformation != null)
            {
                eventObject.LanguageId = RequestInformation.ContentLanguage;
                eventObject.UserId = RequestInformation.UserId;
                eventObject.VisitorId = RequestInformation.ClientTellaraGUID;
            }

            return eventObject;
        }

        /// <summary>
        /// Logs a new analytics event
        /// </summary>
        public void Log(IAnalyticsEventData eventObject)
        {
            // These checks sit outside the try, so argument errors reach the caller as they are
            // instead of being turned into the ApplicationException below.
            if (eventObject == null)
            {
                throw new ArgumentNullException("IAnalyticsEventData cannot be null");
            }

            if (eventObject.EventName == null)
            {
                throw new ArgumentException("EventName cannot be null");
            }

            if (eventObject.EventName.Length == 0)
            {
                throw new ArgumentException("EventName cannot be empty");
            }

            try
            {
                // When storage is disabled the event is dropped silently, with no exception.
                if (AreBusinessAnalyticsAllowed())
                {
                    BusinessAnalyticsEventDal.Log(eventObject);
                }
            }
            catch (Exception ex)
            {
                // Any failure from the data-access object, such as a connection or
                // stored-procedure error, is logged first and then replaced by a general
                // ApplicationException.
                EkException.LogException(ex);
                EkException.ThrowException(new ApplicationException("Business Analytics Event-Logging Failed (see the Windows event log for details)"));
            }
        }

        /// <summary>
        /// Preferred overload
        /// </summary>
        public void Log(string eventName)
        {
            // The empty string becomes a null Xml value in the three-argument overload.
            Log(eventName, "");
        }

        /// <summary>
        /// Overload for events with xml
        /// </summary>
        public void Log(string eventName, string xml)
        {
            Log(eventName, xml, 1);
        }

        /// <summary>
        /// Overload for events with event-count greater than one
        /// </summary>
        public void Log(string eventName, string xml, int count)
        {
            // create object
            IAnalyticsEventData eventObject = CreateAnalyticsEventData();
            eventObject.EventName = eventName;
            // Empty XML is sent as null rather than as an empty XML document; a count passed in is
            // stored as given, with no range check.
            eventObject.Xml = string.IsNullOrEmpty(xml) ? null : xml;
            eventObject.EventCount = count;

            // persist it
            Log(eventObject);
        }
        #endregion


        #region Protected Methods

        protected bool AreBusinessAnalyticsAllowed()
        {
            // This flag governs event writing only; AnalyticsQueryService checks a separate
            // reports flag for reading.
            return RequestInformation.EnableBusinessAnalyticsEventStorage;
        }

        #endregion
    }
}
