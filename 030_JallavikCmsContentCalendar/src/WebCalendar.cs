using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Text;

using System.Collections;
using System.Xml;
using Jallavik.Cms.Common.Calendar;
using Jallavik.Cms.Common;
using Jallavik.Cms.DataIO;
using Microsoft.Practices.EnterpriseLibrary.Validation;
using Microsoft.VisualBasic;
using System.Data.SqlClient;
using StringBuilder = System.Text.StringBuilder;
using System.Xml.Serialization;

namespace Jallavik.Cms.Content.Calendar
{
    /// <summary>
    /// Provides methods to manage web calendars
    /// </summary>
    [XmlInclude(typeof(WebCalendarData))]
    public class WebCalendar : CmsBusinessObject, IWebCalendar
    {
        #region Private Fields
        private CalendarDal _calendarDal;
        private EkRequestInformation _requestInformation;
        private WebEventManager _eventManager;
        private EkContent _ekContent;
        #endregion Private Fields

        #region Constructors
        /// <summary>
        /// Calendar constructor
        /// </summary>
        public WebCalendar()
        {
            // retrieve request information from provider
            _requestInformation = ObjectFactory.GetRequestInfoProvider().GetRequestInformation();

            // A language of -1 means none was set on the request, so the site default is used
            // instead.
            if (_requestInformation.ContentLanguage == -1)
            {
                _requestInformation.ContentLanguage = _requestInformation.DefaultContentLanguage;
            }
        }

        /// <summary>
        /// Calendar constructor
        /// </summary>
        /// <param name="requestInformation">RequestInformation object</param>
        public WebCalendar(EkRequestInformation requestInformation)
        {
            // Fails here rather than later, since every data access member builds its helpers from
            // this request information.
            if (requestInformation == null) { throw new InvalidOperationException(Errors.WebCalendar_RequestInfoNeeded); }

            _requestInformation = requestInformation;
        }

        #endregion Constructors

        #region Public Static Fields
        /// <summary>
        /// Gets the WebEvent Smartform Id
        /// </summary>
        public static long WebEventSmartformId
        {
            get
            {
                object cachedID = null;
                // The ASP.NET cache is only touched when an HTTP context exists; outside a request
                // the id is looked up again on every call.
                if (EkFunctions.IsContextValid())
                {
                    cachedID = Context.Cache.Get("ekWebCalendarSmartFormId");
                }
                if (cachedID == null)
                {
                    try
                    {
                        Collection collection = new EkContent(ObjectFactory.GetRequestInfoProvider().GetRequestInformation()).GetAllXmlConfigurations("", Jallavik.Cms.Common.EkEnumeration.XmlConfigType.Smart_Form, false);

                        // The configuration list is 1-based, so this takes its first entry and the
                        // id read below comes from it.
                        collection = collection[1] as Collection;

                        if (EkFunctions.IsContextValid())
                        {
                            Context.Cache.Put("ekWebCalendarSmartFormId", collection["CollectionID"]);
                        }

                        // The cached value is stored boxed and unboxed straight to long, so it
                        // must be put in as a long for the cached branch to cast back.
                        return (long) collection["CollectionID"];
                    }
                    catch (Exception ex)
                    {
                        // Any lookup or cast failure is wrapped, so callers see one exception type
                        // with the cause kept as the inner exception.
                        throw new Exception("Could not retrieve Event Xml Config", ex);
                    }
                }
                else
                {
                    return (long) cachedID;
                }
            }
        }

        /// <summary>
        /// Gets the MetaType Id for mailing address
        /// </summary>
        internal static long AddressMetaTypeId
        {
            get
            {
                object cachedID = null;
                if (EkFunctions.IsContextValid())
                    cachedID = Context.Cache.Get("ekAddressMetaTypeId");
                if (null == cachedID)
                {
                    try
                    {
                        EkRequestInformation requestInformation = ObjectFactory.GetRequestInfoProvider().GetRequestInformation();
                        // The caller id is set on a freshly obtained request object before the
                        // metadata lookup; the lookup runs under that id, not the caller's own.
                        requestInformation.CallerId = EkConstants.InternalAdmin;
                        EkContent contentApi = new EkContent(requestInformation);
                        // The result is cached as found, so an id that does not exist is stored
                        // and returned until the cache entry goes.
                        long addressId = contentApi.GetMetadataTypeId("MapAddress", requestInformation.ContentLanguage, 0);

                        if (EkFunctions.IsContextValid())
                        {
                            Context.Cache.Put("ekAddressMetaTypeId", addressId);
                        }

                        return addressId;
                    }
                    catch (Exception ex)
                    {
                        throw new Exception("Could not retrieve Event Xml Config", ex);
                    }
                }
                else
                {
                    return (long)cachedID;
                }
            }
        }
        #endregion Public Static Fields

        #region Public Properties
        /// <summary>
        /// Gets the request information
        /// </summary>
        public EkRequestInformation RequestInformation
        {
            get { return _requestInformation; }
            set { _requestInformation = value; }
        }

        /// <summary>
        /// Returns an instance of CalendarDAL
        /// </summary>
        protected CalendarDal CalendarDalInstance
        {
            get
            {
                if (_requestInformation == null) { throw new InvalidOperationException(Errors.WebCalendar_RequestInfoNeeded); }
                // Built once and reused, so a RequestInformation assigned after the first use does
                // not reach this instance.
                if (this._calendarDal == null) { this._calendarDal = new CalendarDal(_requestInformation); }
                return this._calendarDal;
            }
        }

        /// <summary>
        /// Gets the instance of the calendar object
        /// </summary>
        public WebEventManager WebEventManager
        {
            get
            {
                if (RequestInformation == null) { throw new InvalidOperationException(Errors.WebCalendar_RequestInfoNeeded); }
                // Lazily created and kept; later changes to RequestInformation are not seen by the
                // existing manager.
                if ((this._eventManager == null))
                {
                    _eventManager = new WebEventManager(this.RequestInformation);
                }
                return _eventManager;
            }
        }

        private EkContent ekContentRef
        {
            get
            {
                if (RequestInformation == null) { throw new InvalidOperationException(Errors.WebCalendar_RequestInfoNeeded); }
                // Same lazy rule as the manager: the content object keeps the request information
                // it was built with.
                if ((this._ekContent == null))
                {
                    _ekContent = new EkContent(this.RequestInformation);
                }

                return _ekContent;
            }
        }
        #endregion


        #region Public Methods
        /// <summary>
        /// Adds a new web calendar
        /// </summary>
        /// <param name="calendar">Calendar data</param>
        /// <returns>Updated instance of calendar data</returns>
        public WebCalendarData Add(WebCalendarData calendar, Jallavik.Cms.Common.EkEnumeration.WorkSpace ownerType, long ownerId)
        {
            // The folder type is forced to Calendar before validation, so validation and storage
            // always treat the folder as a calendar.
            calendar.FolderType = (int)Jallavik.Cms.Common.EkEnumeration.FolderType.Calendar;
            ValidationResults vr = new ValidationResults();

            // Validation runs before anything is written; on failure the results travel with the
            // exception and nothing is stored.
            if (!(calendar.IsValid(vr))) { throw new InvalidFolderException(Errors.InvalidCalendarCannotBeSaved, vr); }
            calendar.Id = CalendarDalInstance.AddCalendar(calendar, ownerType, ownerId);

            return calendar;
        }

        /// <summary>
        /// Adds a new  Public calendar
        /// </summary>
        /// <param name="calendar">Calendar data</param>
        /// <returns>Updated instance of calendar data</returns>
        public WebCalendarData Add(WebCalendarData calendar)
        {
            calendar.FolderType = (int)Jallavik.Cms.Common.EkEnumeration.FolderType.Calendar;
            ValidationResults vr = new ValidationResults();

            if (!(calendar.IsValid(vr))) { throw new InvalidFolderException(Errors.InvalidCalendarCannotBeSaved, vr); }
            // Caller details are swapped before the template check, so the template lookup already
            // runs as the substituted user.
            SetCallerDetails();
            // A calendar that does not inherit its template must name one; zero counts as no
            // template.
            if (!calendar.IsTemplateInherited && (long)calendar.TemplateId == 0)
            {
                throw new CmsException("TemplateId should not be empty.");
            }
            // A positive id must match an existing template; a lookup returning Id 0 means not
            // found.
            if (!calendar.IsTemplateInherited && (long)calendar.TemplateId > 0 && ekContentRef.GetTemplateInfoByID(calendar.TemplateId).Id == 0)
            {
                throw new CmsException("Not a valid template");
            }
            // The id returned by storage is written back to the passed object, so the caller's
            // instance gains its new id.
            calendar.Id = CalendarDalInstance.AddCalendar(calendar);

            return calendar;
        }

        /// <summary>
        /// Updates a Calendar
        /// </summary>
        /// <param name="calendar">Calendar data</param>
        /// <returns>Calendar data</returns>
        public WebCalendarData Update(WebCalendarData calendar)
        {
            ValidationResults vr = new ValidationResults();

            if (!(calendar.IsValid(vr))) { throw new InvalidFolderException(Errors.InvalidCalendarCannotBeSaved, vr); }
            SetCallerDetails();
            // Unlike Add, an empty template only fails when FolderTemplates is set, so an update
            // that sends no template list leaves the template alone.
            if (!calendar.IsTemplateInherited && (long)calendar.TemplateId == 0  && calendar.FolderTemplates != null )
            { 
                throw new CmsException("TemplateId should not be empty.");
            }
            if (!calendar.IsTemplateInherited && (long)calendar.TemplateId > 0 && ekContentRef.GetTemplateInfoByID(calendar.TemplateId).Id == 0)
            { 
                throw new CmsException("Not a valid template");
            }
            CalendarDalInstance.SaveCalendar(calendar);

            return calendar;
        }

        /// <summary>
        /// Deletes a calendar
        /// </summary>
        /// <param name="id">calendar id</param>
        public void Delete(long id)
        {
            // Zero is rejected as no id; negative values pass through to the data layer.
            if (id == 0) { throw new ArgumentException(Errors.CalendarIdNeededForDelete, "id"); }
            SetCallerDetails();
            CalendarDalInstance.DeleteCalendar(id);
        }

        /// <summary>
        /// Retrieves a web calendar by its id
        /// </summary>
        /// <returns>Web calendar</returns>
        public WebCalendarData GetCalendar(long calendarId)
        {
            return CalendarDalInstance.GetCalendarData(calendarId);
        }

        /// <summary>
        /// Returns an element by using its unique identifier.
        /// </summary>
        /// <param name="calendarId">ID of calendar data to retrieve</param>
        /// <returns></returns>
        public Jallavik.Cms.Common.Calendar.WebCalendarData GetItem(long calendarId)
        {
            Jallavik.Cms.Instrumentation.Log.WriteStartMethod();
            try
            {
                // Execute request
                var criteria = new Jallavik.Cms.Common.Calendar.WebCalendarCriteria();
                criteria.AddFilter
                (
                    WebCalendarProperty.CalendarId
                    , CriteriaFilterOperator.EqualTo
                    , calendarId
                );
                // The criteria filter on one calendar id, so at most the first match is returned
                // and null means not found.
                List<WebCalendarData> result = GetList(criteria);
                if (result.Count > 0)
                {
                    return result[0];
                }
                else
                {
                    return null;
                }
            }
            finally
            {
                Jallavik.Cms.Instrumentation.Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// Returns a list of elements from a Folder based on filter criteria in a ContentCriteria object
        /// </summary>
        /// <param name="criteria"></param>
        /// <returns></returns>
        public List<Jallavik.Cms.Common.Calendar.WebCalendarData> GetList(Jallavik.Cms.Common.Calendar.WebCalendarCriteria criteria)
        {
            Jallavik.Cms.Instrumentation.Log.WriteStartMethod();
            try
            {
                // Execute request
                return CalendarDalInstance.GetList(criteria);
            }
            finally
            {
                Jallavik.Cms.Instrumentation.Log.WriteEndMethod();
            }
        }
        /// <summary>
        /// Explicit interface form; the ref argument is passed through unchanged and never
        /// reassigned.
        /// </summary>
        List<Jallavik.Cms.Common.Calendar.WebCalendarData> IWebCalendar.GetListRef(ref Jallavik.Cms.Common.Calendar.WebCalendarCriteria criteria)
        {
            return GetList(criteria);
        }

        /// <summary>
        /// Returns a public calendar instance by owner type and owner id
        /// </summary>
        /// <param name="ownerType">Owner type</param>
        /// <param name="ownerId">Owner Id</param>
        /// <returns>Public calendar</returns>
        public WebCalendarData GetPublicCalendar(Jallavik.Cms.Common.EkEnumeration.WorkSpace ownerType, long ownerId)
        {
            return CalendarDalInstance.GetPublicCalendarData(ownerType, ownerId);
        }

        /// <summary>
        /// Gets the Public Calendar instance based on the Calendar Id
        /// </summary>
        /// <param name="calendarId">Id of Calendar</param>
        /// <returns>Public calendar</returns>
        public WebCalendarData GetPublicCalendar(long calendarId)
        {
            return CalendarDalInstance.GetPublicCalendarData(calendarId);
        }

        /// <summary>
        /// Gets the iCalendar feed string for the given public calendar id
        /// </summary>
        /// <param name="calendarId"></param>
        /// <returns></returns>
        public string GetICalendarFeed(long calendarId)
        {
            WebCalendarData calendarData = CalendarDalInstance.GetCalendarData(calendarId);
            return GetICalendarFeed(calendarData);
        }

        /// <summary>
        ///  Gets the iCalendar feed string for the given public calendar
        /// </summary>
        /// <param name="calendar">Public calendar object</param>
        /// <returns></returns>
        public string GetICalendarFeed(WebCalendarData calendar)
        {
            StringBuilder iCalendar = new StringBuilder();
            StringBuilder timeZonesSection = new StringBuilder();
            StringBuilder eventsSection = new StringBuilder();

            // add calendar section
            iCalendar.AppendLine("BEGIN:VCALENDAR");
            // Header lines follow iCalendar order: BEGIN first, then METHOD, PRODID and VERSION
            // before any component.
            iCalendar.AppendLine("METHOD:PUBLISH");
            iCalendar.AppendLine("PRODID:Jallavik CMS400.Net " + this.RequestInformation.Version + "." + this.RequestInformation.BuildNumber);
            iCalendar.AppendLine("VERSION:2.0");

            // get the non-variant event list
            List<WebEventData> nonVariantEvents = this.WebEventManager.GetNonVariantEventList((long)calendar.Id);

            // Each time zone is written once per feed, keyed by display name, however many events
            // use it.
            List<string> ProcessedTimeZones = new List<string>();
            foreach (WebEventData eventItem in nonVariantEvents)
            {
                // add the string for the event
                eventsSection.Append(this.WebEventManager.GetEventICalendarString(eventItem));

                // add the time zone info for the event time zone
                if (!ProcessedTimeZones.Contains(eventItem.OriginalTimeZone.DisplayName))
                {
                    // Time zones and events are collected separately so every VTIMEZONE lands
                    // before the VEVENTs that refer to it.
                    timeZonesSection.Append(eventItem.OriginalTimeZone.GetICalTimeZoneSection());
                    ProcessedTimeZones.Add(eventItem.OriginalTimeZone.DisplayName);
                }
            }

            // add the time zones section portion of the feed
            iCalendar.Append(timeZonesSection.ToString());

            // add the events section of the feed
            iCalendar.Append(eventsSection.ToString());

            // add closing calendar tags
            iCalendar.AppendLine("END:VCALENDAR");

            return iCalendar.ToString();
        }

        /// <summary>
        /// Replaces an admin caller with the current user and its authentication token
        /// </summary>
        private void SetCallerDetails()
        {
            // Only an admin caller id is replaced; the user id and its stored authentication token
            // take over for the later calls.
            if (this.User.IsUserIdAdmin(this.RequestInformation.CallerId))
            {
                this.RequestInformation.CallerId = this.RequestInformation.UserId;
                Hashtable userProperties = new EkSiteRW(this.RequestInformation).GetUserIdentity(this.RequestInformation.UserId);
                // Throws if the identity lookup returns no AuthenticationToken entry, since
                // ToString is called on it directly.
                this.RequestInformation.AuthenticationToken = userProperties["AuthenticationToken"].ToString();
            }
        }


        #endregion Public Methods

    }
}
