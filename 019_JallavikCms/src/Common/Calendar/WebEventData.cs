using System;
using System.Collections.Generic;
using System.Web;
using System.Xml.Serialization;
using Jallavik.Cms;
using Jallavik.Cms.Common;
using Microsoft.Practices.EnterpriseLibrary.Validation;

namespace Jallavik.Cms.Common.Calendar
{
    ///<summary>
    ///This class encapsulate information about a Web Event. This is an event that will be displayed on the Web Calendar.
    ///</summary>
    [Serializable]
    public class WebEventData : ContentData
    {
        private string displayTitle;
        private string location;
        private string description;
        private DateTime startUtc;
        private TimeSpan duration;
        private RecurrenceData recurrence;
        private bool isAllDay;
        private bool isCancelled;
        private bool isVariance;
        private DateTime origStartUtc;
        private long parentEventId;
        private TimeZoneInfo currentTimeZone;
        private TimeZoneInfo originalTimeZone;
        private long currentEditor;
        private bool canEdit;
        private bool canDelete;

        /// <summary>
        /// Initializes a new instance of the WebEventData class.
        /// </summary>
        public WebEventData()
        {
            // A new event starts as non-recurring, so IsRecurring is false until a recurrence is
            // assigned.
            this.recurrence = RecurrenceData.CreateNonRecurrence();
            this.TemplateConfiguration = new TemplateData();
            this.XmlConfiguration = new XmlConfigData();
            this.ContType = (int)EkEnumeration.CMSContentType.CalendarEvent;
        }

        /// <summary>
        /// The request information is fetched once per request and shared by every WebEventData
        /// instance through HttpContext.Items. Outside a request, it is fetched again on every
        /// access.
        /// </summary>
        private EkRequestInformation reqInfo
        {
            get
            {
                EkRequestInformation requestInfo = null;
                if (HttpContext.Current != null)
                {
                    if (HttpContext.Current.Items["WebEventDataReqInfo"] != null)
                    {
                        return (EkRequestInformation)HttpContext.Current.Items["WebEventDataReqInfo"];
                    }
                    requestInfo = ObjectFactory.GetRequestInfoProvider().GetRequestInformation();
                    HttpContext.Current.Items.Add("WebEventDataReqInfo", requestInfo);
                    return requestInfo;
                }
                requestInfo = ObjectFactory.GetRequestInfoProvider().GetRequestInformation();
                return requestInfo;
            }
        }
 
        public TimeZoneInfo OriginalTimeZone
        {
            get
            {
                // When no original zone has been set, it falls back to the current (viewer) zone.
                return (null == this.originalTimeZone) ? this.CurrentTimeZone : this.originalTimeZone;
            }
            set
            {
                this.originalTimeZone = value;
            }
        }

        public TimeZoneInfo CurrentTimeZone
        {
            get
            {
                // The zone is resolved lazily and then cached on the instance: the user's zone if
                // one is set, otherwise the system zone.
                if (null == this.currentTimeZone)
                {
                    if (this.reqInfo.UserTimeZone != String.Empty)
                    {
                        this.currentTimeZone = TimeZoneInfo.GetTimeZoneInfo(this.reqInfo.UserTimeZone);
                    }
                    else
                    {
                        this.currentTimeZone = TimeZoneInfo.GetSystemTimeZone();
                    }
                }
                return this.currentTimeZone;
            }
            set
            {
                this.currentTimeZone = value;
            }
        }

        public string DisplayTitle
        {
            get { return this.displayTitle; }
            set { this.displayTitle = value; }
        }

        public string Description
        {
            get { return this.description; }
            set { this.description = value; }
        }

        public string Location
        {
            get { return this.location; }
            set { this.location = value; }
        }
      
        public DateTime EventStartUtc
        {
            get { return this.startUtc; }
            set { this.startUtc = value; }
        }

        [XmlIgnore]
        public DateTime EventStart
        {
            // For all-day events, only the UTC date is used and no zone conversion is applied, so
            // the date does not move between viewers in different zones.
            get { return this.isAllDay ? this.startUtc.Date : this.ConvertUtcToTimeZoneTime(this.startUtc); }
            set { this.startUtc = this.isAllDay ? value.Date : this.ConvertTimeZoneTimeToUtcTime(value); }
        }

        public DateTime EventEndUtc
        {
            get { return startUtc.Add(this.duration); }
            // Setting the end stores only the duration. Set EventStartUtc first, or the end will
            // move when the start changes.
            set { this.duration = value.Subtract(startUtc); }
        }

        [XmlIgnore]
        public DateTime EventEnd
        {
            // For all-day events, EventEnd returns the start date rather than start plus duration.
            get { return this.isAllDay ? this.EventStartUtc.Date : this.ConvertUtcToTimeZoneTime(this.EventEndUtc); }
            set
            {
                // For all-day events, setting EventEnd is ignored, so Duration stays at 24 hours.
                if (!this.isAllDay)
                {
                    var newValueInUtc = this.ConvertTimeZoneTimeToUtcTime(value);
                    this.duration = newValueInUtc.Subtract(this.startUtc);
                }
            }
        }

        public TimeSpan UtcOffset
        {
            // This is the viewer's offset at the event start, so it follows daylight-saving time
            // for that date.
            get { return CurrentTimeZone.GetUtcOffsetFromUtc(this.EventStartUtc); }
        }
      
        public TimeSpan Duration
        {
            get { return duration; }
            set { duration = value; }
        }

        public RecurrenceData Recurrence
        {
            get { return recurrence; }
            set { recurrence = value; }
        }

        public bool IsAllDay
        {
            get { return this.isAllDay; }
            set
            {
                this.isAllDay = value;
                if (value)
                {
                    // The date is truncated before the duration is reset. For example, a
                    // 9:00–17:00 event becomes 00:00 on the same day with a duration of 24h.
                    // Setting the flag to false does not restore the old times.
                    EventStartUtc = EventStartUtc.Date;
                    EventEndUtc = EventEndUtc.Date;
                    Duration = new TimeSpan(24, 0, 0);
                }
            }
        }

        public bool IsVariance
        {
            get { return this.isVariance; }
            set { this.isVariance = value; }
        }

        public bool IsCancelled
        {
            get { return this.isCancelled; }
            set { this.isCancelled = value; }
        }

        public DateTime OriginalStartUtc
        {
            get { return this.origStartUtc; }
            set { this.origStartUtc = value; }
        }

        public long ParentEventId
        {
            get { return this.parentEventId; }
            set { this.parentEventId = value; }
        }

        public bool IsRecurring
        {
            get { return this.Recurrence != null && this.Recurrence.RecurrenceType != RecurrenceType.None; }
        }

        /// <summary>
        /// Gets or sets the id of the user who is currently editing this content.
        /// </summary>
        [XmlIgnore]
        public long CurrentEditor
        {
            get { return this.currentEditor; }
            set { this.currentEditor = value; }
        }

        /// <summary>
        /// Gets or sets a boolean value to determine whether or not the web event can be edited by the requesting user.
        /// </summary>
        [XmlIgnore]
        public bool CanEdit
        {
            get { return this.canEdit; }
            set { this.canEdit = value; }
        }

        /// <summary>
        /// Gets or sets a boolean value to determine whether or not the web event can be deleted by the requesting user.
        /// </summary>
        [XmlIgnore]
        public bool CanDelete
        {
            get { return this.canDelete; }
            set { this.canDelete = value; }
        }
        
        #region Create Occurrances and Variances

        /// <summary>
        /// Creates a variance from a recurring event instance.
        /// </summary>
        /// <param name="occurrenceStartUtc">The date</param>
        /// <returns></returns>
        public virtual WebEventData CreateVariance(DateTime occurrenceStartUtc)
        {
            // Only a recurring master can produce a variance. Variances of variances are rejected.
            if (!this.IsRecurring)
            {
                throw new Exception(Errors.CannotCreateVarianceFromNonRecurrence);
            }

            if (this.IsVariance)
            {
                throw new Exception(Errors.CannotCreateVarianceFromVariance);
            }

            var newEvent = this.Clone();

            // set basic properties
            newEvent.IsVariance = true;
            // An Id of -1 marks the variance as new and not yet stored. ParentEventId links it
            // back to the master.
            newEvent.Id = -1;
            newEvent.Recurrence = RecurrenceData.CreateNonRecurrence();
            newEvent.ParentEventId = this.Id;
            
            //if do not specify the time then need do not need it to be the whole day.
            //so the Allday flag should be false when earsecheck is checked out
            //And: not whole day means all day's hour and Min not equal occurance's hour and Min
            if(this.IsAllDay && 
                (occurrenceStartUtc.Hour != this.startUtc.Hour ||
                occurrenceStartUtc.Minute != this.startUtc.Minute))
              newEvent.IsAllDay  = false;
           
            // OriginalStartUtc records which occurrence is being replaced, while EventStartUtc can
            // later move.
            newEvent.OriginalStartUtc = occurrenceStartUtc;
            newEvent.EventStartUtc = occurrenceStartUtc;
            return newEvent;
        }

        public virtual WebEventData CreateVariance(DateTime originalStartUtc, DateTime newStartUtc)
        {
            var newEvent = this.CreateVariance(originalStartUtc);
            newEvent.EventStartUtc = newStartUtc;
            return newEvent;
        }

        #endregion
      
        #region Date/Time Methods

        /// <summary>
        /// Gets the original event start time (time of starting defined by the creator) in the calendar's time zone, 
        /// even when a user in another time zone is requesting the data.
        /// </summary>
        /// <returns>Date+time as defined by the calendar's time zone.</returns>
        public DateTime GetOriginalTimeZoneEventStart()
        {
            return GetOriginalTimeZoneEventStart(this);
        }

        /// <summary>
        /// Gets the event start Utc DateTime for a calendar occurance.
        /// </summary>
        /// <param name="occurrenceDate"></param>
        /// <returns></returns>
        public DateTime GetEventStartUtcForOccurrence(DateTime occurrenceDate)
        {
            return GetEventStartUtcForOccurrence(this, occurrenceDate);
        }

        #endregion

        #region Validation

        public virtual ValidationResults Validate()
        {
            ValidationResults results = new ValidationResults();
            // This also catches a negative Duration, because EventEndUtc is start plus duration.
            if (this.EventStartUtc > this.EventEndUtc)
            {
                results.AddResult(new ValidationResult(Errors.WebEvent_StartLessThanEnd, this, "EventStartUtc", "", null));
            }

            if (this.Recurrence != null && this.Recurrence.EndDateUtc < this.EventStartUtc)
            {
                // if the end date is not assigned (0001/01/01), ignore.
                if (this.Recurrence.EndDateUtc.Date != DateTime.MinValue.Date)
                {
                    results.AddResult(new ValidationResult(Errors.WebEvent_ReccurrenceEndLessThanStart, this, "EndDateUtc", "", null));
                }
            }
            if(this.IsRecurring && this.recurrence != null)
            {
                // Only the UTC dates are compared. The times of day may differ.
                if (this.recurrence.StartDateUtc.Date != this.EventStartUtc.Date)
                {
                    results.AddResult(new ValidationResult(Errors.WebEvent_RecurrenceStartMustEqualEventStart, this, "EventStartUtc", "", null));
                }
            }

            if (EventStartUtc == DateTime.MinValue)
            {
                results.AddResult(new ValidationResult(GetMessage("EventStartUtc not set"), this, null, null, null));
            }

            if (EventEndUtc == DateTime.MinValue)
            {
                results.AddResult(new ValidationResult(GetMessage("EventEndUtc not set"), this, null, null, null));
            }

            return results;
        }

        #endregion

        #region Static Calculation Methods

        /// <summary>
        /// Gets the original time at which the event starts for a specific eventData record.
        /// </summary>
        /// <param name="eventData">
        /// An instance of an eventData record that has TimeZoneData configured.
        /// This is the original, "Source Of Truth" time frame of the event, as defined by the Event Creator.
        /// </param>
        /// <returns>
        /// Date+Time of the date the event starts in its original time zone.
        /// </returns>
        public static DateTime GetOriginalTimeZoneEventStart(WebEventData eventData)
        {
            if (!eventData.IsRecurring)
            {
                throw new InvalidOperationException(Errors.WebEvent_RecurringMethodException);
            }

            // Converts with OriginalTimeZone, which falls back to CurrentTimeZone when unset.
            return eventData.OriginalTimeZone.ConvertUtcToTimeZone(eventData.EventStartUtc);
        }

        /// <summary>
        /// Recurring Events do not track specific times of events in certain cases.
        /// It also does not track DateTimes that span 
        /// Specifically, the DateTimes stored from the front end have time information that should stay in the evnet context.
        /// This method extracts the ACTUAL time for a recurring event, from the event's RecurrenceData.DateTimes collection, and assigns it 
        /// to the date to be recurred.
        /// </summary>
        /// <param name="eventData"></param>
        /// <param name="occurrenceDate"></param>
        /// <returns></returns>
        public static DateTime GetEventStartUtcForOccurrence(WebEventData eventData, DateTime occurrenceDate)
        {
            if (!eventData.IsRecurring)
            {
                throw new InvalidOperationException(Errors.WebEvent_RecurringMethodException);
            }

            var originalNonRecurringTimeZoneTime = WebEventData.GetOriginalTimeZoneEventStart(eventData);
            // Takes the occurrence's date with the master's local time of day. For example, a
            // master at 09:00 local and an occurrence on May 3 give May 3 at 09:00 local.
            var newDateInOriginalTimeZone = new DateTime(occurrenceDate.Year, occurrenceDate.Month, occurrenceDate.Day, originalNonRecurringTimeZoneTime.Hour, originalNonRecurringTimeZoneTime.Minute, originalNonRecurringTimeZoneTime.Second);
            var newDateInOriginalTimeZoneUtc = eventData.OriginalTimeZone.ConvertToUtc(newDateInOriginalTimeZone);
            // The UTC time is put back onto the occurrence date, so a conversion that crosses
            // midnight keeps the occurrence's calendar day. For example, 20:00 at UTC-5 becomes
            // 01:00 UTC on the occurrence day, not the next day.
            var newDateInOriginalTimeZoneUtcOnSameDayAsOccurence = new DateTime(occurrenceDate.Year, occurrenceDate.Month, occurrenceDate.Day, newDateInOriginalTimeZoneUtc.Hour, newDateInOriginalTimeZoneUtc.Minute, newDateInOriginalTimeZoneUtc.Second);

            return newDateInOriginalTimeZoneUtcOnSameDayAsOccurence;
        }

        #endregion

        #region Protected Methods

        protected DateTime ConvertUtcToTimeZoneTime(DateTime time)
        {
            return this.CurrentTimeZone.ConvertUtcToTimeZone(time);
        }

        protected DateTime ConvertTimeZoneTimeToUtcTime(DateTime time)
        {
            return this.CurrentTimeZone.ConvertToUtc(time);
        }

        #endregion
        public virtual WebEventData Clone()
        {
            // The constructor defaults are overwritten by CopyEventData.
            WebEventData eventData = new WebEventData();
            CopyEventData(this, eventData);
            return eventData;
        }

        protected virtual void CopyEventData(WebEventData sourceEvent, WebEventData destinationEvent)
        {
            if (null == destinationEvent)
            {
                throw new ArgumentNullException("destinationEvent");
            }

            if (null == sourceEvent)
            {
                throw new ArgumentNullException("sourceEvent");
            }

            // Start Custom Clone

            // event related props
            destinationEvent.DisplayDateCreated = sourceEvent.DisplayDateCreated;
            destinationEvent.DisplayEndDate = sourceEvent.DisplayEndDate;
            destinationEvent.DisplayGoLive = sourceEvent.DisplayGoLive;
            destinationEvent.DisplayLastEditDate = sourceEvent.DisplayLastEditDate;
            destinationEvent.EditorFirstName = sourceEvent.EditorFirstName;
            destinationEvent.EditorLastName = sourceEvent.EditorLastName;
            destinationEvent.UserId = sourceEvent.UserId;
            destinationEvent.FolderName = sourceEvent.FolderName;
            destinationEvent.HyperLink = sourceEvent.HyperLink;
            destinationEvent.Image = sourceEvent.Image;
            destinationEvent.ImageThumbnail = sourceEvent.ImageThumbnail;
            destinationEvent.InheritedFrom = sourceEvent.InheritedFrom;
            destinationEvent.IsInherited = sourceEvent.IsInherited;
            destinationEvent.IsMetaComplete = sourceEvent.IsMetaComplete;
            destinationEvent.IsPrivate = sourceEvent.IsPrivate;
            destinationEvent.IsPublished = sourceEvent.IsPublished;
            destinationEvent.IsXmlInherited = sourceEvent.IsXmlInherited;
            destinationEvent.LanguageDescription = sourceEvent.LanguageDescription;
            destinationEvent.ManualAlias = sourceEvent.ManualAlias;
            destinationEvent.ManualAliasId = sourceEvent.ManualAliasId;
            destinationEvent.MediaText = sourceEvent.MediaText;
            destinationEvent.ParentEventId = sourceEvent.ParentEventId;
            destinationEvent.Path = sourceEvent.Path;
            destinationEvent.Quicklink = sourceEvent.Quicklink;
            destinationEvent.Status = sourceEvent.Status;
            destinationEvent.StyleSheet = sourceEvent.StyleSheet;
            destinationEvent.SubType = sourceEvent.SubType;
            destinationEvent.Type = sourceEvent.Type;
            destinationEvent.Updates = sourceEvent.Updates;
            destinationEvent.XmlInheritedFrom = sourceEvent.XmlInheritedFrom;

            // content base props
            destinationEvent.Id = sourceEvent.Id;
            destinationEvent.Title = sourceEvent.Title;
            destinationEvent.LanguageId = sourceEvent.LanguageId;
            destinationEvent.ContType = sourceEvent.ContType;
            destinationEvent.FolderId = sourceEvent.FolderId;
            destinationEvent.StyleSheet = sourceEvent.StyleSheet;
            destinationEvent.Teaser = sourceEvent.Teaser;

            // content data props
            destinationEvent.AssetData = sourceEvent.AssetData;
            destinationEvent.Comment = sourceEvent.Comment;
            destinationEvent.DateCreated = sourceEvent.DateCreated;
            destinationEvent.GoLive = sourceEvent.GoLive;
            destinationEvent.Html = sourceEvent.Html;
            destinationEvent.LastEditDate = sourceEvent.LastEditDate;
            destinationEvent.DateModified = sourceEvent.DateModified;
            destinationEvent.EndDate = sourceEvent.EndDate;
            destinationEvent.EndDateAction = sourceEvent.EndDateAction;
            destinationEvent.ManualAlias = sourceEvent.ManualAlias;
            destinationEvent.IsSearchable = sourceEvent.IsSearchable;
            destinationEvent.MetaData = sourceEvent.MetaData;
            destinationEvent.TemplateConfiguration = sourceEvent.TemplateConfiguration;
            destinationEvent.XmlConfiguration = sourceEvent.XmlConfiguration;

            // calendar event props
            destinationEvent.DisplayTitle = sourceEvent.DisplayTitle;
            destinationEvent.Location = sourceEvent.Location;
            destinationEvent.Description = sourceEvent.Description;
            // The start is copied before IsAllDay, so the all-day setter truncates the copied
            // start and resets the duration to 24h.
            destinationEvent.EventStartUtc = sourceEvent.EventStartUtc;
            destinationEvent.Duration = sourceEvent.Duration;
            destinationEvent.IsVariance = sourceEvent.IsVariance;
            destinationEvent.IsCancelled = sourceEvent.IsCancelled;
            destinationEvent.IsAllDay = sourceEvent.IsAllDay;
            // Throws when the source Recurrence is null. The recurrence is cloned, while
            // TemplateConfiguration, XmlConfiguration and MetaData are copied by reference.
            destinationEvent.Recurrence = sourceEvent.Recurrence.Clone();
            destinationEvent.ParentEventId = sourceEvent.ParentEventId;
            destinationEvent.OriginalStartUtc = sourceEvent.OriginalStartUtc;
            // The backing fields are copied through their getters. This resolves a lazy zone, and
            // the fallback OriginalTimeZone becomes an explicit value on the copy.
            destinationEvent.CurrentTimeZone = sourceEvent.CurrentTimeZone;
            destinationEvent.OriginalTimeZone = sourceEvent.OriginalTimeZone;
            destinationEvent.CanEdit = sourceEvent.CanEdit;
            destinationEvent.CanDelete = sourceEvent.CanDelete;
            // End Custom Clone
        }
    }

    /// <summary>
    /// Groups variances by a long key. Which id the key holds is decided by the callers.
    /// </summary>
    [Serializable]
    public class WebEventVarianceDictionary : Dictionary<long, List<WebEventData>>
    {
    }
}
