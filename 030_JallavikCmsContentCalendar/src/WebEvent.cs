/*
 * Extends event data with request-bound operations. It renders an event as iCalendar VEVENT text:
 * the master event carries its recurrence rule and excluded dates, and any non-cancelled variances
 * follow as separate blocks that reuse the parent's UID. It expands occurrences over a date window
 * through a recurrence manager chosen by recurrence type, and it validates variances against their
 * parent event. The event data layer and event manager are built lazily from the request
 * information. That information must therefore be set before calling the database-backed paths
 * (ParentEvent, ValidateVariance, the parameterless ToICalendarString and ToICalendarString's
 * owner lookup).
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Text;

using Jallavik.Cms.Common.Calendar;
using Jallavik.Cms.Common;
using Microsoft.Practices.EnterpriseLibrary.Validation;
using Jallavik.Cms.Content.Calendar.RecurrenceManagers;
using System.Web;
using System.Text.RegularExpressions;
using Jallavik.Cms.Content.Calendar;
using Jallavik.Cms.Instrumentation;
using System.Xml.Serialization;


namespace Jallavik.Cms.Content.Calendar
{
    /// <summary>
    /// Provides methods to manage web events
    /// </summary>
    [Serializable]
    public class WebEvent: WebEventData, IWebEvent
    {
        #region Private Fields
        /// <summary>
        /// Built on first use by the EventDal property; it keeps the request information it was
        /// created with.
        /// </summary>
        private EventDal _eventDalInstance;
        /// <summary>
        /// Built on first use by the EventManager property from the current request information.
        /// </summary>
        private WebEventManager _eventManager;        

        /// <summary>
        /// Shared by the lazy EventDal and EventManager, the parent-event wrapper and the iCalendar
        /// owner lookup.
        /// </summary>
        private EkRequestInformation requestInformation;
        /// <summary>
        /// Cached result of the ParentEvent lookup; it stays null and is looked up again on each
        /// access while no parent is found.
        /// </summary>
        private WebEvent _parentEvent;

        #endregion Private Fields

        #region Constructors
        /// <summary>
        /// Default constructor
        /// </summary>
        public WebEvent()
        {
        }

        /// <summary>
        /// Creates an instance of WebEvent
        /// </summary>
        /// <param name="requestInformation">Request information object</param>
        public WebEvent(Jallavik.Cms.Common.EkRequestInformation requestInformation)
        {
            this.requestInformation = requestInformation;
        }

        /// <summary>
        /// Creates an instance of WebEvent
        /// </summary>
        /// <param name="requestInformation">Request information object</param>
        /// <param name="eventData">Event data</param>
        public WebEvent(Jallavik.Cms.Common.EkRequestInformation requestInformation, WebEventData eventData)
        {
            this.requestInformation = requestInformation;
            // Fills this instance from eventData, so the wrapper carries the same event values
            // plus a request context.
            CopyEventData(eventData, this);
        }

        /// <summary>
        /// Creates an instance of WebEvent
        /// </summary>
        /// <param name="eventData">Event data</param>
        public WebEvent(WebEventData eventData)
        {
            // Takes the request information from the provider, so this overload works without an
            // explicit context.
            requestInformation = ObjectFactory.GetRequestInfoProvider().GetRequestInformation();
            CopyEventData(eventData, this);
        }

        #endregion Constructors

        #region Public Properties
        /// <summary>
        /// Gets the request information object
        /// </summary>
        public EkRequestInformation RequestInformation
        {
            get
            {
                return requestInformation;
            }
            set
            {
                // Replacing the value does not rebuild an EventDal or WebEventManager that has
                // already been created.
                requestInformation = value;
            }
        }

        /// <summary>
        /// Instance of EventDal
        /// </summary>
        private EventDal EventDal
        {
            get
            {
                // Fails early rather than handing a null context to the data layer.
                if (requestInformation == null)
                { throw new InvalidOperationException(Errors.RequestInfoNeeded); }
                if (_eventDalInstance == null)
                {
                    _eventDalInstance = new EventDal(requestInformation);
                }
                return _eventDalInstance;
            }
            set { _eventDalInstance = value; }
        }

        private WebEventManager EventManager
        {
            get
            {
                // Same guard as EventDal, because the manager also needs a request context.
                if (requestInformation == null)
                { throw new InvalidOperationException(Errors.RequestInfoNeeded); }
                if (_eventManager == null)
                {
                    _eventManager = new WebEventManager(requestInformation);
                }
                return _eventManager;
            }
        }

        /// <summary>
        /// Gets the parent recurring WebEvent
        /// </summary>
        [XmlIgnore]
        public WebEvent ParentEvent
        {
            get
            {
                // Only events with a positive ParentEventId (variances) have a parent to load.
                if ((_parentEvent == null) && ParentEventId>0)
                {
                    WebEventData eventData = EventManager.GetItem(ParentEventId,LanguageId);
                    // The loaded parent is wrapped with this event's request information so its
                    // own lazy services work.
                    if (eventData != null)
                        _parentEvent = new WebEvent(RequestInformation,eventData);
                }
                return _parentEvent;
            }
        }
        #endregion Public Properties

        #region Public methods
        /// <summary>
        /// Converts the instance of recurring event to an ical formatted string
        /// </summary>
        /// <returns>String representation of the instance data</returns>
        public string ToICalendarString()
        {
            List<WebEventData> variances=new List<WebEventData>();
            // Only a recurring master event has variances; a variance or a one-off event renders
            // with an empty list.
            if (Recurrence.RecurrenceType!=RecurrenceType.None && !IsVariance)
            {
                variances = EventDal.GetVarianceList(Id);
            }
            return ToICalendarString(variances);
        }

        /// <summary>
        /// Converts the instance of recurring event to an ical formatted string
        /// </summary>
        /// <returns>String representation of the instance data</returns>
        public string ToICalendarString(List<WebEventData> variances)
        {
            
            // Collects the start values of cancelled variances as a comma-separated list for the
            // master's EXDATE line.
            StringBuilder excludeDates = new StringBuilder();
            StringBuilder iCalString = new StringBuilder();
            foreach (WebEventData eventItem in variances)
            {
                if (eventItem.IsCancelled)
                {
                    if (excludeDates.Length > 0)
                    {
                        excludeDates.Append(",");
                    }
                    // All-day exclusions use the UTC date only, matching the EXDATE;VALUE=DATE
                    // form written at 794.
                    if (IsAllDay)
                    {
                        excludeDates.Append(eventItem.EventStartUtc.ToString("yyyyMMdd"));
                    }
                    else
                    {
                        // Timed exclusions are shifted into the original time zone so they agree
                        // with the TZID used at 798.
                        excludeDates.Append(OriginalTimeZone.ConvertUtcToTimeZone(eventItem.EventStartUtc).ToString("yyyyMMddTHHmmss"));
                    }
                }
                else
                {
                    // A variance that is already a WebEvent is reused; otherwise it is wrapped
                    // with this request context.
                    WebEvent variance=eventItem as WebEvent;                   

                    if (variance == null)
                    {
                        variance = new WebEvent(RequestInformation, eventItem);
                    }
                    // A variance renders through the parameterless overload, which skips the
                    // variance lookup because IsVariance is true.
                    iCalString.Append(variance.ToICalendarString());
                }
            }
            // The master VEVENT is built last but inserted at the front, so it comes before its
            // variance blocks.
            iCalString.Insert(0,ToICalendarString(excludeDates.ToString()));
            return iCalString.ToString();
        }

        /// <summary>
        /// Builds one VEVENT block. Cancelled occurrences arrive preformatted in excludeDates and
        /// are emitted only for recurring masters.
        /// </summary>
        private string ToICalendarString(string excludeDates)
        {
            StringBuilder iCalendar =
                new StringBuilder();
            
            DateTime createdOn = DateCreated;

            iCalendar.AppendLine("BEGIN:VEVENT");
            iCalendar.AppendLine("X-WR-EKID:" + Id.ToString());
            iCalendar.AppendLine("X-WR-EKLANG:" + LanguageId.ToString());
            if (IsVariance)
            {
                // A variance shares its parent's UID; together with the RECURRENCE-ID written at
                // 805, this marks it as replacing one occurrence of that series.
                iCalendar.AppendLine("UID:" + ParentEventId.ToString());
            }
            else
            {
                iCalendar.AppendLine("UID:" + this.Id.ToString());
            }
            this.CurrentTimeZone.ConvertUtcToTimeZone(this.EventStartUtc).ToString();
            this.CurrentTimeZone.ConvertUtcToTimeZone(this.EventEndUtc).ToString();
            iCalendar.AppendLine("CREATED:" + CalendarUtility.GetUtcISODateString(createdOn));
            iCalendar.AppendLine("DTSTAMP:" + CalendarUtility.GetUtcISODateString(DateTime.UtcNow));
            EkRequestInformation requestInfo = this.RequestInformation;

            // When the event has no owner the request user takes over; otherwise the request's
            // user id is set to the event owner for the owner lookup and restored afterwards.
            var originalRequestUserId = requestInfo.UserId;
            if (this.UserId == 0 && requestInfo.UserId > 0)
            {
                this.UserId = requestInfo.UserId;
            }
            else
            {
                requestInfo.UserId = this.UserId;
            }
            // The owner lookup runs whenever either id is non-zero, and its result decides the
            // ORGANIZER line.
            if (this.UserId != 0 | requestInfo.UserId !=0 )
            {
                Jallavik.Cms.UserData userData = ObjectFactory.GetUser(requestInfo).
                    GetItem(this.UserId);

                if (userData != null)
                {
                    // The owner's own address is preferred, then the system address, then a
                    // generated no-response address.
                    if (isValidEmail(userData.Email))
                    {
                        iCalendar.AppendLine("ORGANIZER;CN=\"" + userData.DisplayName + "\":mailto:" + userData.Email);
                    }
                    else
                    {
                        if (isValidEmail(RequestInformation.SystemEmail))
                        {
                            iCalendar.AppendLine("ORGANIZER;CN=\"" + userData.DisplayName + "\":mailto:" + RequestInformation.SystemEmail);
                        }
                        else
                        {
                            List<string> hostUrl = new List<string>();
                            if (Jallavik.Cms.Common.EkFunctions.IsContextValid())
                            {
                                // The host is taken from the current HTTP request only when a
                                // context exists; otherwise the list stays empty.
                                hostUrl.AddRange(System.Web.HttpContext.Current.Request.Url.Host.Split(new char[] { '.' }));
                            }
                            if (hostUrl.Count > 2)
                            {
                                hostUrl.RemoveRange(0, hostUrl.Count - 2);
                            }
                            if (hostUrl.Count == 1)
                            {
                                // A single-label host such as localhost becomes localhost.com.
                                hostUrl.Add("com");
                            }
                            string organizerEmail = "no-response@" + string.Join(".", hostUrl.ToArray());

                            iCalendar.AppendLine("ORGANIZER;CN=\"" + userData.DisplayName + "\":mailto:" + organizerEmail);
                        }
                    }
                }
            }

            // Restores the request's user id changed at 666, so the shared request information is
            // left as it was.
            requestInfo.UserId = originalRequestUserId;

            if (!IsAllDay) // dates
            {
                // Timed one-off events get their start and end in the original time zone here;
                // timed recurring masters get them at 784.
                if (Recurrence.RecurrenceType == RecurrenceType.None)
                {
                    iCalendar.AppendLine("DTSTART;TZID=\"" + OriginalTimeZone.DisplayName + "\":" + OriginalTimeZone.ConvertUtcToTimeZone(this.EventStartUtc).ToString("yyyyMMddTHHmmss"));
                    iCalendar.AppendLine("DTEND;TZID=\"" + OriginalTimeZone.DisplayName + "\":" + OriginalTimeZone.ConvertUtcToTimeZone(this.EventEndUtc).ToString("yyyyMMddTHHmmss"));
                }
            }
            else // all day
            {
                // All-day dates are taken straight from the UTC values as yyyyMMdd, with no
                // time-zone conversion.
                iCalendar.AppendLine("DTSTART;VALUE=DATE:" + EventStartUtc.ToString("yyyyMMdd"));
                iCalendar.AppendLine("DTEND;VALUE=DATE:" + EventEndUtc.ToString("yyyyMMdd"));
            }

            iCalendar.AppendLine(WrapAndCleanLines("SUMMARY:" + EscapeICalText(this.DisplayTitle)));
            string hrefHost = ("on" == requestInformation.HttpsProtocol.ToLower() ? "https://" : "http://");
            hrefHost = hrefHost + requestInformation.HostUrl;
            hrefHost = hrefHost + (requestInformation.HostPort != "80" ? ":" + requestInformation.HostPort : "");
            string sLink = EkFunctions.QualifyURL(hrefHost, requestInformation.SitePath + Quicklink);

            // HTML alternative description: escaped title, escaped description, and a "View
            // Original" link to the event page.
            string desc = "X-ALT-DESC;FMTTYPE=text/html:<HTML><HEAD><TITLE>{0}</TITLE></HEAD><BODY>{1}<BR /><BR /><BR /><A HREF=\"{2}\">View Original</A></BODY></HTML>";
            // This assignment changes the event's own Description, so later reads of the property
            // also lack the CRLF pairs.
            Description = Description.Replace("\r\n", "");

            desc = string.Format(desc, EscapeICalText(DisplayTitle), EscapeICalText(Description), EscapeICalText(sLink));
            iCalendar.AppendLine(WrapAndCleanLines(desc));
            iCalendar.AppendLine(WrapAndCleanLines("LOCATION:" + EscapeICalText(Location)));
            iCalendar.AppendLine("URL:" + sLink);


            // Plain-text DESCRIPTION is the same text with HTML removed, for clients that ignore
            // X-ALT-DESC.
            iCalendar.AppendLine(WrapAndCleanLines("DESCRIPTION:" + EscapeICalText(EkFunctions.RemoveHTML(Description))));


            if (IsPrivate)
            {
                iCalendar.AppendLine("CLASS:PRIVATE");
            }
            else
            {
                iCalendar.AppendLine("CLASS:PUBLIC");
            }

            // Only a master event writes recurrence rules and exclusions; variances describe a
            // single occurrence.
            if (IsVariance == false && this.Recurrence.RecurrenceType != RecurrenceType.None) // use recurrence rules
            {
                RecurrenceManager recurranceSelfManager = null;

                // Same type-to-manager mapping as GetRecurrenceManager; any other type leaves the
                // manager null and writes no rule.
                switch (this.Recurrence.RecurrenceType)
                {
                    
                    case RecurrenceType.Daily:
                        recurranceSelfManager = new DailyRecurrenceManager();
                        break;

                    case RecurrenceType.Weekly:
                        recurranceSelfManager = new WeeklyRecurrenceManager();
                        break;

                    case RecurrenceType.MonthlyByDate:
                    case RecurrenceType.MonthlyByDay:
                        recurranceSelfManager = new MonthlyRecurrenceManager();
                        break;
                    case RecurrenceType.Yearly:
                        recurranceSelfManager = new YearlyRecurrenceManager();
                        break;
                }

                if (recurranceSelfManager != null)
                {
                    List<WebEventData> occurrenceList = new List<WebEventData>();

                    // Occurrences are expanded for one year from EventStart, and the first one
                    // supplies the series' DTSTART and DTEND.
                    occurrenceList = recurranceSelfManager.GetEventOccurrences(this,
                        new List<WebEventData>(), this.EventStart, this.EventStart.AddYears(1));

                    if (!this.IsAllDay)
                    {
                        iCalendar.AppendLine("DTSTART;TZID=\"" + this.OriginalTimeZone.DisplayName + "\":" + occurrenceList[0].EventStart.ToString("yyyyMMddTHHmmss"));
                        iCalendar.AppendLine("DTEND;TZID=\"" + this.OriginalTimeZone.DisplayName + "\":" + occurrenceList[0].EventEnd.ToString("yyyyMMddTHHmmss"));
                    }
                    // The manager appends the recurrence rule text derived from this event's
                    // Recurrence settings.
                    iCalendar.Append(recurranceSelfManager.GetICalendarString(this));
                }

                if (excludeDates.Length > 0)
                {
                    if (this.IsAllDay)
                    {
                        // Exclusion format must match the DTSTART form: date-only for all-day
                        // events, zoned local time otherwise.
                        iCalendar.AppendLine("EXDATE;VALUE=DATE:" + excludeDates);
                    }
                    else
                    {
                        iCalendar.AppendLine("EXDATE;TZID=\"" + this.OriginalTimeZone.DisplayName + "\":" + excludeDates);
                    }
                }
            }

            if (this.IsVariance == true)
            {
                // Identifies the replaced occurrence by its original UTC start, not by the
                // variance's new start.
                iCalendar.AppendLine("RECURRENCE-ID:" + CalendarUtility.GetUtcISODateString(OriginalStartUtc));
            }

            iCalendar.AppendLine("END:VEVENT");
            return iCalendar.ToString();
        }

        bool isValidEmail(string email)
        {
            // Return true if email is in valid e-mail format. 
            if (string.IsNullOrEmpty(email)) return false;
            Regex reg = new Regex(@"^[a-zA-Z0-9._%+-]+@[a-zA-Z0-9.-]+[.]{1}[a-zA-Z]{2,4}$");
            return reg.IsMatch(email);
        }
        /// <summary>
        /// Used by each text property written into the VEVENT; null becomes empty.
        /// </summary>
        private static string EscapeICalText(string value)
        {
            if (value == null) return string.Empty;
            // Backslashes are escaped first so the escapes added afterwards are not doubled. CRLF
            // is replaced before the lone CR and LF so that it yields a single \n.
            return value.Replace("\\", "\\\\").Replace(";", "\\;").Replace(",", "\\,")
                .Replace("\r\n", "\\n").Replace("\n", "\\n").Replace("\r", "\\n");
        }

        /// <summary>
        /// Folds long content lines by inserting CRLF plus a space, which iCalendar readers join
        /// back together.
        /// </summary>
        string WrapAndCleanLines(string inputText)
        {
            inputText = inputText.Replace("\r\n", " ");
            // Text under 75 characters is returned as one line, with only its CRLF pairs turned
            // into spaces.
            if (inputText.Length < 75)
            {
                return inputText;
            }
            else
            {
                StringBuilder retVal = new StringBuilder();

                while (inputText.Length > 0)
                {
                    // Chunks of 73 characters, e.g. 150 characters become 73, 73 and 4, joined by
                    // CRLF and a leading space.
                    int length = inputText.Length > 73 ? 73 : inputText.Length;

                    retVal.Append(inputText.Substring(0, length));

                    inputText = inputText.Remove(0, length);

                    retVal.Append("\r\n ");
                }

                // Removes the separator appended after the final chunk.
                return retVal.ToString().Trim(new char[] { ' ', '\r', '\n' });
            }
        }
        /// <summary>
        /// Gets a non-cancelled occurrences of the event between specified start and end dates
        /// </summary>
        /// <param name="startUtc">Utc start date</param>
        /// <param name="endUtc">Utc end date</param>
        /// <returns>List of Events</returns>
        public List<WebEventData> GetEventOccurrenceList(DateTime startUtc, DateTime endUtc)
        {
            // Passing an empty variance list means no occurrence is replaced or removed by a
            // variance.
            return GetEventOccurrenceList(startUtc, endUtc, new List<WebEventData>());
        }

        /// <summary>
        /// Gets a list of occurrences for the given event
        /// </summary>
        /// <param name="startUtc">Start date utc</param>
        /// <param name="endUtc">End date utc</param>
        /// <param name="variances">List of event variances</param>
        /// <returns>List of events</returns>
        public List<WebEventData> GetEventOccurrenceList(DateTime startUtc, DateTime endUtc, List<WebEventData> variances)
        {
            // The start must not be after the end; equal values select a single day after
            // normalisation.
            if (startUtc > endUtc) { throw new ArgumentException(Errors.WebEvent_StartGreaterThanEnd, "start"); }
            if (this.Recurrence == null) throw new ArgumentNullException("eventData.Recurrence");
            
            // normalize
            startUtc = new DateTime(startUtc.Year, startUtc.Month, startUtc.Day,0,0,0);
            // The window is widened to whole days: day D at 14:30 through day E at 09:00 becomes D
            // at 00:00:00 through E at 23:59:59.
            endUtc = new DateTime(endUtc.Year, endUtc.Month, endUtc.Day,23,59,59);
            List<WebEventData> eventList = new List<WebEventData>();
            // The manager is chosen by recurrence type and applies the given variances to the
            // occurrences it generates.
            RecurrenceManager monthlyRecurranceManager = GetRecurrenceManager();

            if (monthlyRecurranceManager != null)
            {
                return monthlyRecurranceManager.GetEventOccurrences(this, variances, startUtc, endUtc);
            }
            else
            {
                // Without a manager, only a non-recurring event can appear; it appears at most
                // once.
                if (IsRecurring == false)
                {
                    // Included when the event starts inside the window, or when it started earlier
                    // and is still running at the window start.
                    if (this.EventStartUtc <= endUtc && this.EventStartUtc >= startUtc || (this.EventStartUtc <= startUtc && this.EventEndUtc >= startUtc))
                    {
                        eventList.Add(this);
                    }
                }
            }
            return eventList;
        }

        /// <summary>
        /// Gets an instance of the recurrence manager for the given event
        /// </summary>
        /// <returns>Instance of recurrence manager</returns>
        public RecurrenceManager GetRecurrenceManager()
        {
            // MonthlyByDate and MonthlyByDay share one manager; any other type returns null, which
            // callers treat as having no recurrence expansion.
            RecurrenceManager monthlyRecurranceManager = null;
            switch (Recurrence.RecurrenceType)
            {
                case RecurrenceType.Daily:
                    monthlyRecurranceManager = new DailyRecurrenceManager();
                    break;

                case RecurrenceType.Weekly:
                    monthlyRecurranceManager = new WeeklyRecurrenceManager();
                    break;

                case RecurrenceType.MonthlyByDate:
                case RecurrenceType.MonthlyByDay:
                    monthlyRecurranceManager = new MonthlyRecurrenceManager();
                    break;
                case RecurrenceType.Yearly:
                    monthlyRecurranceManager = new YearlyRecurrenceManager();
                    break;
            }
            return monthlyRecurranceManager;
        }

        /// <summary>
        /// Validates the instance of an event variance
        /// </summary>
        /// <returns>Validation results</returns>
        public ValidationResults ValidateVariance()
        {
            // A non-variance event always gets an empty result.
            ValidationResults validationResult = new ValidationResults();
            if (IsVariance)
            {
                // Without a parent no further check is possible, so a single error is returned at
                // once.
                if (ParentEvent == null)
                {
                    validationResult.AddResult(new ValidationResult(Errors.InvalidEventCannotBeSaved,this,"","",null));
                    return validationResult;
                }
                // A cancellation must fall on a day when the parent actually occurs; only the date
                // part is compared.
                if (IsCancelled && ParentEvent.IsOccurrenceValid(EventStartUtc, true) == false)
                {
                    validationResult.AddResult(new ValidationResult(Errors.WebEvent_InvalidOccurrenceDate, this, "", "", null));
                }
                // Only unsaved variances (Id zero or negative) are checked for clashes with
                // existing ones.
                if (Id <= 0)
                {
                    WebEventVarianceDictionary varianceDictionary = EventManager.GetVarianceEventList(FolderId, ParentEventId);
                    if (varianceDictionary != null)
                    {
                        if (varianceDictionary.ContainsKey(ParentEventId))
                        {
                            foreach (WebEventData eventItem in varianceDictionary[ParentEventId])
                            {
                                // An existing variance with the same UTC start means this
                                // occurrence is already varied; one error is enough, so the loop
                                // stops.
                                if (eventItem.EventStartUtc == EventStartUtc)
                                {
                                    validationResult.AddResult(new ValidationResult(Errors.WebEvent_VarianceAlreadyExists, this, "", "", null));
                                    break;
                                }
                            }
                        }
                    }
                }
            }
            return validationResult;
        }

        /// <summary>
        /// Checks to see if occurrenceStartUtc is a valid occurrence
        /// </summary>
        /// <param name="occurrenceStartUtc">Occurrence date</param>
        /// <returns>True or false</returns>
        public bool IsOccurrenceValid(DateTime occurrenceStartUtc)
        {
            return IsOccurrenceValid(occurrenceStartUtc, false);
        }

        /// <summary>
        /// Checks to see if occurrenceStartUtc is a valid occurrence
        /// </summary>
        /// <param name="occurrenceStartUtc">Occurrence date time in utc</param>
        /// <returns>True or false</returns>
        public bool IsOccurrenceValid(DateTime occurrenceStartUtc,bool CheckDayPartOnly)
        {
            // Both bounds are the same instant, so after normalisation the query covers that whole
            // day.
            List<WebEventData> occurrences = GetEventOccurrenceList(occurrenceStartUtc,occurrenceStartUtc);
            
            bool isFound = false;
            foreach (WebEventData eventItem in occurrences)
            {
                // All-day events are always matched by date, since their times carry no meaning.
                if (CheckDayPartOnly || IsAllDay)
                {
                    if (eventItem.EventStartUtc.Date != occurrenceStartUtc.Date) continue;
                    isFound = true;
                    break;
                }
                else
                {
                    // Timed events need an exact UTC start match unless CheckDayPartOnly is set.
                    if (eventItem.EventStartUtc == occurrenceStartUtc)
                    {
                        isFound = true;
                        break;
                    }
                }
            }
            return isFound;
        }

        /// <summary>
        /// Creates a new web event variance
        /// </summary>
        /// <param name="occurrenceStartUtc">Occurrence start date</param>
        /// <returns>WebEvent instance</returns>
        /// <remarks>Users can configure the value of alloweddays (in web.config) to create variances (
        /// cancelled or otherwise) for older occurrences. By default it is set to -1 (disabled).
        /// </remarks>
        public override WebEventData CreateVariance(System.DateTime occurrenceStartUtc)
        {
            // The base variance is wrapped with this event's request information, so the new
            // variance can reach its parent and services.
            return new WebEvent(RequestInformation, base.CreateVariance(occurrenceStartUtc));
        }

        /// <summary>
        /// Creates a new web event variance
        /// </summary>
        /// <param name="originalStartUtc">Original occurrence start date</param>
        /// <param name="newStartUtc">New occurrence start date</param>
        /// <returns>WebEvent instance</returns>
        /// <remarks>Users can configure the value of alloweddays (in web.config) to create variances (
        /// cancelled or otherwise) for older occurrences. By default it is set to -1 (disabled).
        /// </remarks>
        public override WebEventData CreateVariance(DateTime originalStartUtc, DateTime newStartUtc)
        {
            // Same wrapping as the single-date overload, for a variance whose occurrence moves to
            // newStartUtc.
            return new WebEvent(RequestInformation, base.CreateVariance(originalStartUtc, newStartUtc));
        }
        #endregion Public methods
    }
}
