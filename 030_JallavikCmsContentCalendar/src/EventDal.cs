/*
 * Stores, reads and deletes calendar events that exist both as CMS content items and as a row of
 * scheduling data, and keeps the two in step. Adding or updating writes the content item through a
 * lazily built EkContent: title, teaser, metadata, and the event's own XML inside the Html field.
 * It then saves start time, duration and recurrence through a stored procedure, approves or
 * submits the item, refreshes the per-request cache keyed by id and language, and applies privacy
 * settings. Reads go through stored procedures or a generated paged SQL query and turn each row
 * into a WebEvent, with recurrence rebuilt from columns and event details reloaded from the stored
 * XML. Many methods switch the shared request's content language for a while and rebuild
 * EkContent, then restore the language, and registered strategies are called before and after
 * adds, updates, variance adds and cancellations.
 */
#region Using Directives
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Data;
using System.Data.Common;
using System.Data.SqlClient;
using System.Text;
using System.Data.SqlTypes;
using System.Xml;
using System.IO;
using System.Xml.Serialization;
using System.Web;
using System.Text.RegularExpressions;
using System.Linq;
using System.Reflection;

using Jallavik.Cms;
using Jallavik.Cms.Common.Cache;
using Jallavik.Cms.Common;
using Jallavik.Cms.DataIO;
using Jallavik.Cms.BusinessObjects;
using Jallavik.Cms.Exceptions;
using Jallavik.Cms.Instrumentation;
using Jallavik.Cms.Extensibility;
using Jallavik.Cms.Content.Behaviors;
using C = Jallavik.Cms.Common;
using DataIO = Jallavik.Cms.DataIO;
using Jallavik.Cms.Common.Calendar;
using Jallavik.Cms.Content.Calendar.EventPersistence;

using BO = Jallavik.Cms.BusinessObjects;
using VB = Microsoft.VisualBasic;
using Jallavik.Cms.User;

#endregion

namespace Jallavik.Cms.Content.Calendar
{
    #region Event Data Layer

    /// <summary>
    /// Data layer for calendar events built on EkDataAccess, whose m_objRI field holds the request
    /// information used for connection strings, content language and caller identity. An instance
    /// keeps one cached EkContent between calls, so methods that change the request language
    /// replace or clear that cached instance themselves.
    /// </summary>
    [Serializable]
    public class EventDal : EkDataAccess
    {
        /// <summary>
        /// Stored procedure names used below. The variance id list is run through a plain EXEC
        /// string, while the others are set as CommandText on a StoredProcedure command.
        /// </summary>
        private const string Proc_GetVarianceIdList = "cms_GetWebCalendarEventVarianceIds";
        private const string Proc_SaveWebEventData = "cms_SaveWebEvent";
        private const string Proc_DeleteWebEventData = "cms_DeleteWebEvent";
        private const string Proc_GetEventList = "cms_getwebeventlist";
        private const string Proc_GetEventListPreview = "cms_getwebeventlistpreview";
        private const string Proc_GetEvent = "cms_GetWebEvent";
        private const string Proc_GetEventPreview = "cms_GetWebEventPreview";

        /// <summary>
        /// Cached EkContent built on first use by EkContentRef. CheckEventOut and CheckEventIn
        /// replace it whenever they switch language, and Add sets it to null after adding a
        /// variance, so the next EkContentRef access builds a fresh one.
        /// </summary>
        private EkContent _ekContent;

        #region Construction and Property Accessors

        public EventDal( EkRequestInformation requestInformation )
            : base( requestInformation )
        {
            // This check runs after the base constructor call, so the base class has already
            // received the value even when it is null; the exception then stops construction.
            if ( requestInformation == null )
            {
                throw new InvalidOperationException( Errors.WebCalendar_RequestInfoNeeded );
            }
        }

        /// <summary>
        /// Exposes the base class's request information. Setting it does not rebuild an EkContent
        /// that is already cached in _ekContent.
        /// </summary>
        public EkRequestInformation RequestInformation
        {
            get
            {
                return m_objRI;
            }
            set
            {
                m_objRI = value;
            }
        }

        /// <summary>
        /// Builds the EkContent on first use. A ContentLanguage of -1 means no language is chosen,
        /// so it is replaced by the default language on the shared request object before
        /// construction. That change stays on the request after the property returns.
        /// </summary>
        private EkContent EkContentRef
        {
            get
            {
                if ( _ekContent == null )
                {
                    if ( RequestInformation == null )
                    {
                        throw new InvalidOperationException( Errors.WebCalendar_RequestInfoNeeded );
                    }

                    if ( RequestInformation.ContentLanguage == -1 )
                    {
                        RequestInformation.ContentLanguage = RequestInformation.DefaultContentLanguage;
                    }

                    _ekContent = new EkContent( m_objRI );
                }
                return _ekContent;
            }
        }

        #endregion

        #region content add and update methods (with MetaXML)

        /// <summary>
        /// Add a new event to the database
        /// </summary>
        /// <param name="eventData"></param>
        /// <returns>Content Id of the saved event</returns>
        public long Add( WebEventData eventData, string MetaXML )
        {
            // The steps run in this order: validate, build the metadata XML, write the event XML
            // into Html, pick a language, reuse an existing variance when one matches, and
            // otherwise create the content item. After that it saves the scheduling data, caches
            // the result and applies privacy. The value returned is eventData.Id; for a matched
            // cancelled variance this is the existing variance's id.
            if ( eventData == null )
            {
                throw new ArgumentNullException( "eventData" );
            }

            // Event title cannot contain any of: '*', '/', '|', '\', '>', '<', '"'.
            char[] invalidChars = new char[] { '*', '/', '|', '\\', '>', '<', '"' };
            // IndexOfAny returns -1 when none of the listed characters occur. Any hit, at any
            // position, rejects the title before anything is written; for example "A/B Meeting"
            // fails on '/'.
            if ( eventData.Title.IndexOfAny( invalidChars ) > -1 )
            {
                throw new InvalidContentException( "Event title is invalid. Cannot contain any of the following: '*', '/', '|', '\\', '>', '<', '\"'." );
            }

            // validate folder type is calendar
            if ( this.EkContentRef.GetFolderType( eventData.FolderId ) != Common.EkEnumeration.FolderType.Calendar )
            {
                throw new ArgumentException( "Events can only be added to a calendar. The folder specified was not a calendar." );
            }

            // Convert incoming Meta Data array to Meta XML if only one is provided.
            if ( String.IsNullOrEmpty( MetaXML ) && eventData.MetaData != null && eventData.MetaData.Length > 0 )
            {
                // Used only when the caller passed no XML. A MetaXML supplied by the caller wins
                // over the MetaData array even if both are present.
                MetaXML = getMetaXML( eventData );
            }

            // CHECK IF IMAGE EXISTS...
            string imageFileName = "";
            if ( eventData.Image != null )
            {
                // The image path, if any, is passed unchanged to AddContent. A missing image
                // becomes an empty string.
                imageFileName = eventData.Image;
            }

            // write XML from data object

            EqualizeAddresses( ref eventData, ref MetaXML );
            // EqualizeAddresses has just run and may have copied Location into the address
            // metadata or the metadata value into Location. Ampersands are escaped after that
            // step, so a copied address is escaped too; "Arts & Crafts" becomes "Arts &amp;
            // Crafts".
            MetaXML = MetaXML.Replace( "&", "&amp;" );
            // Serializes the event into eventData.Html before AddContent stores that Html as the
            // content body, so the XML already holds the location that was just equalized.
            SaveEventDataXml( eventData );

            // determine content language for new event
            int langId = RequestInformation.ContentLanguage;

            // The language falls back in three steps: the request's content language, then the
            // event's own language, then the site default. A value of -1 at any step means unset;
            // for example, request -1 and event 3 gives 3.
            if ( langId == -1 )
            {
                langId = eventData.LanguageId;
            }

            if ( langId == -1 )
            {
                langId = RequestInformation.DefaultContentLanguage;
            }

            long returnedId = -1;
            // A variance is one changed or cancelled occurrence of a recurring event. Before a new
            // one is created, the variance list for this folder is fetched with ParentEventId as
            // the event id and the EventStartUtc to EventEndUtc window. A repeated save therefore
            // updates or reuses a stored variance instead of adding another.
            if ( eventData.IsVariance )
            {
                // First we need to check if the exact variance already exists.
                var varianceList = this.GetEventList( eventData.FolderId, eventData.ParentEventId, eventData.EventStartUtc, eventData.EventEndUtc, EventReturnType.Variances );

                if ( varianceList.Count > 0 )
                {
                    if ( eventData.IsCancelled )
                    {
                        // Find the one that matches the start and end date.
                        foreach ( var variation in varianceList )
                        {
                            // A cancelled occurrence that already exists at the same start is
                            // reused: eventData is replaced by the stored variation, nothing new
                            // is created, and its id is returned. Only the start time is compared,
                            // not the end.
                            if ( variation.EventStartUtc == eventData.EventStartUtc && variation.IsCancelled == true )
                            {
                                eventData = variation;
                                returnedId = variation.Id;
                                break;
                            }
                        }
                    }
                    else
                    {
                        // Find the variation that we are trying to update.
                        foreach ( var variance in varianceList )
                        {
                            // A non-cancelled variance at the same start receives the incoming
                            // values by taking over its id and going through Update; returnedId
                            // then skips the add below. Update already saves the scheduling row,
                            // caches the event and applies privacy, and the end of this method
                            // repeats those steps.
                            if ( variance.EventStartUtc == eventData.EventStartUtc && variance.IsCancelled == false && variance.IsVariance == true )
                            {
                                //// Replace the id, so when we update it overwrites it.
                                eventData.Id = variance.Id;
                                this.Update( eventData, MetaXML );
                                returnedId = variance.Id;
                                break;
                            }
                        }
                    }
                }
            }

            // Reached for new definitions and for variances with no stored match. The before hooks
            // run first, so a strategy can cancel before any content exists. The hook that fires
            // depends on IsVariance and IsCancelled.
            if ( returnedId == -1 )
            {
                // fire before Add() event:
                if ( eventData.IsVariance && eventData.IsCancelled )
                {
                    this.OnBeforeCancelOccurrence( eventData );
                }
                else if ( eventData.IsVariance )
                {
                    this.OnBeforeAddVariance( eventData );
                }
                else if ( !eventData.IsVariance )
                {
                    this.OnBeforeAdd( eventData );
                }

                // if teaser wasn't set, generate a default one:
                if ( String.IsNullOrEmpty( eventData.Teaser ) )
                {
                    // Only an empty or null teaser is replaced; Update, by contrast, always
                    // regenerates it. Example: DisplayTitle "Concert" and Location "Hall" give
                    // "Concert<br />Hall<br />", followed by the start time text, another break
                    // and the description.
                    eventData.Teaser = eventData.DisplayTitle
                        + "<br />" + eventData.Location
                        + "<br />" + eventData.EventStart.ToString()
                        + "<br />" + eventData.Description;
                }

                if ( !eventData.IsSearchable.HasValue )
                {
                    BO.Organization.FolderManager fm = new BO.Organization.FolderManager();
                    // When the caller left IsSearchable unset, the folder's content-searchable
                    // setting is used. AddContent below reads IsSearchable.Value without a check,
                    // so this step must come first.
                    eventData.IsSearchable = fm.GetItem( eventData.FolderId, false ).IscontentSearchable;
                }

                
                if ( !eventData.IsVariance )
                {
                    // Creates the definition as web-event content under the calendar smart form
                    // id. It stores Html with the event XML, the teaser and MetaXML, and the
                    // returned content id becomes eventData.Id.
                    eventData.Id = EkContentRef.AddContent(
                        ""
                        , ""
                        , ""
                        , ""
                        , eventData.Title
                        , eventData.Comment
                        , eventData.Html
                        , ""
                        , eventData.Teaser
                        , langId.ToString()
                        , eventData.FolderId
                        , eventData.GoLive
                        , eventData.EndDate
                        , MetaXML
                        , 0
                        , WebCalendar.WebEventSmartformId
                        , eventData.TemplateConfiguration.Id
                        , C.EkEnumeration.CMSContentType.Content
                        , C.EkEnumeration.CMSContentSubtype.WebEvent
                        , ""
                        , EkEnumeration.ContentAddAction.Add
                        , false
                        , eventData.IsSearchable.Value
                        , false
                        , 0
                        , imageFileName, 0);
                }
                else
                {
                    // Variances are added as the internal admin caller. After the call, CallerId
                    // is set from UserId, and the cached EkContent is cleared so the next access
                    // builds a new one for the current request.
                    EkContentRef.RequestInformation.CallerId = EkConstants.InternalAdmin;
                    // Same call as for a definition, except for the flag that follows
                    // IsSearchable, which is true here.
                    eventData.Id = this.EkContentRef.AddContent(
                        ""
                        , ""
                        , ""
                        , ""
                        , eventData.Title
                        , eventData.Comment
                        , eventData.Html
                        , ""
                        , eventData.Teaser
                        , langId.ToString()
                        , eventData.FolderId
                        , eventData.GoLive
                        , eventData.EndDate
                        , MetaXML
                        , 0
                        , WebCalendar.WebEventSmartformId
                        , eventData.TemplateConfiguration.Id
                        , C.EkEnumeration.CMSContentType.Content
                        , C.EkEnumeration.CMSContentSubtype.WebEvent
                        , ""
                        , EkEnumeration.ContentAddAction.Add
                        , false
                        , eventData.IsSearchable.Value
                        , true
                        , 0
                        , imageFileName, 0);
                    EkContentRef.RequestInformation.CallerId = EkContentRef.RequestInformation.UserId;
                    _ekContent = null;
                }

                // Path here is the folder path of the new item. GetEventFromReader, by contrast,
                // builds Path as folder path plus title.
                eventData.Path = this.EkContentRef.GetFolderPath( eventData.FolderId );

                // Copies onto the new item the subscriptions of the folder whose permissions the
                // calendar inherits.
                UpdateFolderSubscriptions( eventData.FolderId, eventData.Id );

                try
                {
                    // Users who may approve publish the new item directly; everyone else submits
                    // it into the workflow. Errors in this step are caught, so the add still
                    // completes and returns the id.
                    VB.Collection permissions = EkContentRef.CanIv2_0( eventData.Id, "content" );
                    if ( permissions.Contains( "CanIApprove" ) && (bool)permissions["CanIApprove"] )
                    {
                        EkContentRef.Approvev2_0( eventData.Id, "" );
                    }
                    else
                    {
                        EkContentRef.SubmitForPublicationv2_0( eventData.Id, eventData.FolderId, "" );
                    }
                }
                catch ( System.Exception )
                {

                }

                // fire after Add() event:
                if ( eventData.IsVariance && eventData.IsCancelled )
                {
                    // The after hooks mirror the before hook chosen above. They only notify
                    // strategies and have no cancel check.
                    this.OnAfterCancelOccurrence( eventData );
                }
                else if ( eventData.IsVariance )
                {
                    this.OnAfterAddVariance( eventData );
                }
                else if ( !eventData.IsVariance )
                {
                    this.OnAfterAdd( eventData );
                }
            }

            // Writes the scheduling row once an id exists. This also runs on the reuse paths: for
            // a matched cancelled variance it rewrites the stored variation's row, and for an
            // updated variance it repeats the save that Update already made.
            if ( eventData.Id > 0 )
            {
                SaveEventData( eventData );
            }

            // Caches the event under the key id~language, for example "42~2", for the rest of the
            // request. GetEvent reads the same key.
            RequestCache<WebEventData>.Insert(CacheKey(eventData.Id, eventData.LanguageId), "JallavikWebEvent", eventData );

            // Applies inheritance and private flags by comparing them with the published copy of
            // the item.
            EnableEventPrivacySettings( eventData );

            return eventData.Id;
        }

        /// <summary>
        /// This just calls the Add(eventData, MetaXML) method 
        /// </summary>
        /// <param name="eventData">A populated WebEventData object to save</param>
        /// <returns>The Id of the event</returns>
        public long Add( WebEventData eventData )
        {
            // Builds MetaXML from the MetaData array. A null array gives an empty string, and the
            // main Add then also finds no array to convert, so the metadata stays empty.
            if ( eventData == null )
            {
                throw new ArgumentNullException( "eventData" );
            }

            // Convert incoming Meta Data array to Meta XML.
            string MetaXML = getMetaXML( eventData );

            return Add( eventData, MetaXML );
        }
        #endregion

        #region Updating 8.0 single event series
        /// <summary>
        /// Updates the variances of an event that is part of a recurring series
        /// Makes sure that the plain text, non defining fields remain consistent for all occurences
        /// unless the old value was not consistent.
        /// </summary>
        /// <param name="originalEventData">Old values of the event</param>
        /// <param name="newEventData">New values to update</param>
        public void UpdateEventSeries(WebEventData originalEventData, WebEventData newEventData)
        {
            // Passes an empty MetaXML, so Update leaves existing metadata untouched for each
            // variance it changes.
            UpdateEventSeries(originalEventData, newEventData,"");
        }

        public void UpdateEventSeries(WebEventData originalEventData, WebEventData newEventData,string MetaXML)
        {
            // Variances come from GetVarianceList, which filters by the request's content language
            // when that is above zero. Variances stored in other languages are then not touched.
            List<WebEventData> r = GetVarianceList(newEventData.Id);
            foreach (WebEventData variance in r)
            {
                bool updateVariance = false;

                // Each field is copied only when the variance still held the series' old value and
                // the new value differs. Example: Location changes from "Room A" to "Room B"; a
                // variance at "Room A" becomes "Room B", and one moved to "Room C" stays "Room C".
                // String fields are compared by content.
                if (variance.Title == originalEventData.Title && variance.Title != newEventData.Title)
                {
                    variance.Title = newEventData.Title;
                    updateVariance = true;
                }

                if (variance.Description == originalEventData.Description && variance.Description != newEventData.Description)
                {
                    variance.Description = newEventData.Description;
                    updateVariance = true;
                }

                if (variance.Location == originalEventData.Location && variance.Location != newEventData.Location)
                {
                    variance.Location = newEventData.Location;
                    updateVariance = true;
                }

                if (variance.IsAllDay == originalEventData.IsAllDay && variance.IsAllDay != newEventData.IsAllDay)
                {
                    variance.IsAllDay = newEventData.IsAllDay;
                    updateVariance = true;
                }

                // Duration and IsAllDay follow the same rule as the text fields. An occurrence
                // whose length was changed on its own therefore keeps that length.
                if (variance.Duration == originalEventData.Duration && variance.Duration != newEventData.Duration)
                {
                    variance.Duration = newEventData.Duration;
                    updateVariance = true;                    
                }
                // Only changed variances are written. Each is checked out in its own language,
                // updated through Update, and then has its scheduling row saved again.
                if (updateVariance)
                {
                    CheckEventOut(variance.Id, variance.LanguageId);
                    Update(variance, MetaXML);
                    SaveEventData(variance);
                }
            }
        }
        #endregion

        #region Update
        /// <summary>
        /// Updates an existing event in teh database.
        /// Mainly used for single event updates not recurring events
        /// </summary>
        /// <param name="eventData">Event Data</param>
        /// <remarks>
        /// Updates in a check out, save, check in fashion. All dates must be in UTC time
        /// </remarks>
        public void Update( WebEventData eventData )
        {
            // Convert incoming Meta Data array to Meta XML.
            string MetaXML = getMetaXML( eventData );
            // A null MetaData array yields an empty string and an empty array yields a bare
            // metadata element. In both cases Update finds no meta entries and writes no metadata.
            this.Update( eventData, MetaXML );
        }

        /// <summary>
        /// Update an existing event
        /// </summary>
        /// <param name="eventData">Event Data</param>
        /// <param name="MetaXML">Metadata XML</param>
        /// <remarks>
        /// Updates in a check out, save, check in fashion. All dates must be in UTC time
        /// </remarks>
        public void Update( WebEventData eventData, string MetaXML )
        {
            // Set the content language to the event's language
            var oldEventDataLanguage = RequestInformation.ContentLanguage;
            // Switches the request language to the event's, so content lookups address that
            // language version. oldEventDataLanguage is put back at the end and in the failure
            // handlers below.
            RequestInformation.ContentLanguage = eventData.LanguageId;

            if ( eventData == null )
            {
                throw new ArgumentNullException( "eventData" );
            }

            // Event title cannot contain any of: '*', '/', '|', '\', '>', '<', '"'.
            char[] invalidChars = new char[] { '*', '/', '|', '\\', '>', '<', '"' };
            // Same title rule as in Add, checked before any content is fetched.
            if ( eventData.Title.IndexOfAny( invalidChars ) > -1 )
            {
                throw new InvalidContentException( "Event title is invalid. Cannot contain any of the following: '*', '/', '|', '\\', '>', '<', '\"'." );
            }

            // Any other failure inside this block checks the event back in, restores the language
            // and propagates to the caller. A cancel raised by a Before hook propagates to the
            // caller.
            try
            {
                // fetch the existing content
                ContentEditData oContent = EkContentRef.GetContentForEditing( eventData.Id );

                // apply the changes to the title and description
                oContent.Title = eventData.Title;
                oContent.Image = eventData.Image;
                // Unlike Add, the teaser is always rebuilt from display title, location, start
                // time and description, so a custom teaser is replaced on every update.
                oContent.Teaser = eventData.DisplayTitle + "<br />" + eventData.Location + "<br />" + eventData.EventStart.ToString() + "<br />" + eventData.Description;

                // This has to be done seperately because MetaXML is sometimes in use but does not come in as a standard meta array.
                if ( !( String.IsNullOrEmpty( MetaXML ) ) )
                {
                    // Addresses are equalized only when metadata is supplied. With an empty
                    // MetaXML, Location is saved as given and the address metadata is left alone.
                    this.EqualizeAddresses( ref eventData, ref MetaXML );

                    // save new metadata
                    System.Xml.XmlDocument oMetaXml = new System.Xml.XmlDocument();
                    oMetaXml.LoadXml( MetaXML );
                    System.Xml.XmlNodeList oNodes;
                    // Collects every meta element anywhere in the document, whatever the root
                    // element is called.
                    oNodes = oMetaXml.SelectNodes( "//meta" );

                    try
                    {
                        if ( oNodes != null )
                        {
                            if ( oNodes.Count > 0 )
                            {
                                VB.Collection oMetaData = new VB.Collection();
                                VB.Collection oHash = null;

                                foreach ( System.Xml.XmlNode oNode in oNodes )
                                {
                                    oHash = new VB.Collection();
                                    long r;
                                    // Each meta element becomes a collection with type id, content
                                    // id, text and language, added to oMetaData under its id. An
                                    // element whose id attribute is not a whole number is skipped:
                                    // id="12" is kept, id="x" is not. InnerXml keeps any child
                                    // markup as part of the text.
                                    if (long.TryParse(oNode.Attributes[ "id" ].Value, out r))
                                    {
                                        oHash.Add( r,"MetaTypeID", null, null );
                                        oHash.Add( oContent.Id, "ContentID", null, null );
                                        oHash.Add( oNode.InnerXml, "MetaText", null, null );
                                        oHash.Add( oContent.LanguageId, "ContentLanguage", null, null );
                                        oMetaData.Add( oHash, r.ToString(), null, null);
                                    }
                                }

                                // All parsed entries are sent to UpdateMetaData in a single call.
                                EkContentRef.UpdateMetaData( oMetaData );
                            }
                        }
                    }
                    catch {}
                }

                // Html is rebuilt from the event object, so the stored XML matches the scheduling
                // data that SaveEventData writes later.
                oContent.Html = GetEventDataXml( eventData );

                // Runs after the content edits are prepared but before SaveContentv2_0, so a
                // strategy that cancels leaves the stored item unchanged.
                this.OnBeforeUpdate( eventData );

                EkContentRef.SaveContentv2_0(oContent);
                eventData.Path = this.EkContentRef.GetFolderPath( eventData.FolderId );
            }
            catch(EventCancelledException)
            {
                throw;
            }
            catch
            {
                try
                {
                    CheckEventIn( eventData.Id, eventData.LanguageId );
                }
                catch { }
                RequestInformation.ContentLanguage = oldEventDataLanguage;
                throw;
            }

            // check the Event back in, releasing any existing lock and also saving changes
            try
            {
                // The check-in comes after SaveContentv2_0 and before approval or submission. A
                // failing check-in does not stop the publication step.
                CheckEventIn( eventData.Id, eventData.LanguageId );
            }
            catch { }

            // now that the modifications are complete, checkin the content and make the modifications live:

            try
            {
                // A separate EkContent, built from the request that now carries the event's
                // language, performs approval or submission. The permission check itself goes
                // through the cached instance.
                var ekContent = new EkContent(this.RequestInformation);

                VB.Collection permissions = EkContentRef.CanIv2_0( eventData.Id, "content" );
                if ( permissions.Contains( "CanIApprove" ) && (bool)permissions["CanIApprove"] )
                {
                    ekContent.Approvev2_0( eventData.Id, "" );
                }
                else
                {
                    ekContent.SubmitForPublicationv2_0( eventData.Id, eventData.FolderId, "" );
                }

                ekContent = null;

                // The scheduling row, cache entry, after hooks and privacy settings follow only
                // when publication succeeded. An exception here restores the language and is
                // passed on to the caller.
                SaveEventData( eventData );
                RequestCache<WebEventData>.Insert(CacheKey(eventData.Id, eventData.LanguageId), "JallavikWebEvent", eventData);

                OnAfterUpdate( eventData );
                EnableEventPrivacySettings( eventData );
            }
            catch
            {
                RequestInformation.ContentLanguage = oldEventDataLanguage;
                throw;
            }
            
            // Restores the caller's language on the success path.
            RequestInformation.ContentLanguage = oldEventDataLanguage;
        }
        #endregion

        #region Add Variance???
        /// <summary>
        /// Save additional event information
        /// </summary>
        /// <param name="eventData"></param>
        public void AddAdditionalEventData( WebEventData eventData )
        {
            // Writes only the scheduling row. The content item, metadata, cache and hooks are left
            // alone.
            this.SaveEventData( eventData );
        }
        #endregion

        #region Add/Update 8.0 Data
        /// <summary>
        /// Save event Information to the WebEventData table
        /// </summary>
        /// <param name="eventData">WebEvents object to save</param>
        /// <remarks>This proc will Add or Update as needed</remarks>
        private void SaveEventData( WebEventData eventData )
        {
            // set seconds to 0... getting milliseconds rounded off
            eventData.EventStartUtc = new DateTime(
                eventData.EventStartUtc.Year, eventData.EventStartUtc.Month, eventData.EventStartUtc.Day,
                eventData.EventStartUtc.Hour, eventData.EventStartUtc.Minute, 0 );

            // EventStartUtc has just lost its seconds and milliseconds (10:15:42.5 becomes
            // 10:15:00) and also its Kind, because this DateTime constructor creates an
            // Unspecified value. Duration is then sent as a DateTime offset from the 1900 base
            // date; 1 h 30 min becomes 01:30 on that day, and a duration of a day or more moves
            // into later days.
            DateTime duration = new DateTime(1900, 1, 1).Add(eventData.Duration);
            DateTime minValue = new DateTime(1800, 01, 01);
            // A non-recurring event whose end date lies before the 1800 floor, such as
            // DateTime.MinValue, is raised to that floor. This keeps the parameter inside the SQL
            // datetime range, which cannot hold year-one values. End dates of recurring events
            // pass through unchanged.
            if (eventData.Recurrence.EndDateUtc < minValue && eventData.Recurrence.RecurrenceType == Common.RecurrenceType.NonRecurring)
            {
                eventData.Recurrence.EndDateUtc = minValue;
            }
            

            // Save the event inforamtion
            using ( SqlConnection connection = new SqlConnection( RequestInformation.ConnectionString ) )
            {
                // Run the SP for inserting or updating event information.
                using ( SqlCommand command = connection.CreateCommand() )
                {
                    // The procedure adds or updates the row for eventId, as the remarks above
                    // state.
                    command.CommandText = Proc_SaveWebEventData;
                    command.CommandType = CommandType.StoredProcedure;

                    command.Parameters.Add( SqlDbParameter.SqlInParameter( "eventId", eventData.Id, DbType.Int64, 8 ) );
                    command.Parameters.Add( SqlDbParameter.SqlInParameter( "startTimeUtc", eventData.EventStartUtc, DbType.DateTime, 4 ) );
                    command.Parameters.Add( SqlDbParameter.SqlInParameter( "duration", duration, DbType.DateTime, 4 ) );
                    command.Parameters.Add( SqlDbParameter.SqlInParameter( "isAllDay", eventData.IsAllDay, DbType.Boolean, 2 ) );
                    // A null Location is stored as empty text, and the caller's object is changed
                    // to match.
                    if ( eventData.Location == null )
                    {
                        eventData.Location = "";
                    }
                    command.Parameters.Add( SqlDbParameter.SqlInParameter( "location", eventData.Location, DbType.String, 1024 ) );
                    command.Parameters.Add( SqlDbParameter.SqlInParameter( "parentEventId", eventData.ParentEventId, DbType.Int64, 8 ) );
                    // The recurrence id goes in and is read back after execution.
                    command.Parameters.Add( SqlDbParameter.SqlInOutParameter( "recurrenceId", eventData.Recurrence.Id, DbType.Int64, 8 ) );
                    command.Parameters.Add( SqlDbParameter.SqlInParameter( "recurrenceType", (int)eventData.Recurrence.RecurrenceType, DbType.Int32, 4 ) );
                    command.Parameters.Add( SqlDbParameter.SqlInParameter( "recurrenceEndDate", eventData.Recurrence.EndDateUtc, DbType.DateTime, 4 ) );
                    command.Parameters.Add( SqlDbParameter.SqlInParameter( "multiple", eventData.Recurrence.RecurrenceMultiple, DbType.Int32, 4 ) );
                    command.Parameters.Add( SqlDbParameter.SqlInParameter( "dayOfWeekMask", (int)eventData.Recurrence.Days, DbType.Int32, 4 ) );
                    command.Parameters.Add( SqlDbParameter.SqlInParameter( "dayOfPeriod", eventData.Recurrence.DayOfMonth, DbType.Int32, 4 ) );
                    command.Parameters.Add( SqlDbParameter.SqlInParameter( "monthOfYear", eventData.Recurrence.Month, DbType.Int32, 4 ) );
                    // OriginalTimeZone must be set, because its StandardName is what gets stored.
                    command.Parameters.Add( SqlDbParameter.SqlInParameter( "originatingTimeZone", eventData.OriginalTimeZone.StandardName, DbType.String, 50 ) );
                    command.Parameters.Add( SqlDbParameter.SqlInParameter( "intervals", eventData.Recurrence.Intervals, DbType.Int32, 4 ) );
                    command.Parameters.Add( SqlDbParameter.SqlInParameter( "isVariance", eventData.IsVariance, DbType.Boolean, 2 ) );
                    command.Parameters.Add( SqlDbParameter.SqlInParameter( "isCancelled", eventData.IsCancelled, DbType.Boolean, 2 ) );
                    
                    connection.Open();
                    command.ExecuteNonQuery();
                    // The procedure's output replaces Recurrence.Id on the caller's object.
                    eventData.Recurrence.Id = (long)command.Parameters[ "RecurrenceId" ].Value;
                }
            }
        }
        #endregion

        #region Delete
        /// <summary>
        /// Delete an event with a specific language
        /// </summary>
        /// <param name="eventId">Event Id</param>
        /// <param name="languageId">Language Id</param>
        public void Delete( long eventId, int languageId )
        {
            // Deletes one language version. It checks the item in if needed and removes the
            // content through the delete behavior. It then removes all variances and the event's
            // scheduling row, and invalidates the cache entry for this id and language.
            try
            {
                int originalLanguageId = RequestInformation.ContentLanguage;

                // Only a languageId above 1 switches languages. 0, -1 and 1 keep the current
                // request language for the status checks.
                if ( languageId > 1 )
                {
                    this.EkContentRef.RequestInformation.ContentLanguage = languageId;
                }

                // A status of "O" leads to a check-in before deletion; a user allowed to approve
                // takes ownership first.
                if ( (string)this.EkContentRef.GetContentStatev2_0( eventId )[ "ContentStatus" ] == "O" )
                {
                    VB.Collection permissions = EkContentRef.CanIv2_0( eventId, "content" );
                    if ( permissions.Contains( "CanIApprove" ) && (bool)permissions[ "CanIApprove" ] )
                    {
                        EkContentRef.TakeOwnership( eventId );
                    }

                    this.CheckEventIn( eventId, languageId );
                }

                // reset language for behavior decorator
                if ( languageId > 1 )
                {
                    this.RequestInformation.ContentLanguage = languageId;
                }

                // Call the behavior handler (which will trigger existing logging strategies)
                new DeleteContentBehavior( this.RequestInformation ).Delete( eventId );
                // Variances are removed after the definition's content and before its scheduling
                // row.
                this.DeleteEventVariances(eventId);
                this.DeleteEventData( eventId );

                // update the caching mechanism
                RequestCache<WebEventData>.Invalidate(CacheKey(eventId, languageId), "JallavikWebEvent");


                // Restores the original language on both the request and the EkContent request.
                this.RequestInformation.ContentLanguage = originalLanguageId;
                this.EkContentRef.RequestInformation.ContentLanguage = originalLanguageId;
            }
            catch ( Exception ex )
            {
                throw ex;
            }
        }

        /// <summary>
        /// Delete an event based on event id (Only necisary if the event is not checked out) should use the above function in most cases
        /// </summary>
        /// <param name="eventId">Event Id</param>
        public void Delete( long eventId )
        {
            // Same sequence as the language-specific Delete, but entirely in the current request
            // language; -1 tells CheckEventIn not to switch. The cache entry removed is the one
            // for the current content language.
            try
            {
                if ( (string)this.EkContentRef.GetContentStatev2_0( eventId )[ "ContentStatus" ] == "O" )
                {
                    VB.Collection permissions = EkContentRef.CanIv2_0( eventId, "content" );
                    if ( permissions.Contains( "CanIApprove" ) && (bool)permissions[ "CanIApprove" ] )
                    {
                        EkContentRef.TakeOwnership( eventId );
                    }

                    this.CheckEventIn( eventId, -1 );
                }

                // Call the behavior handler (which will trigger existing logging strategies)
                new DeleteContentBehavior( this.RequestInformation ).Delete( eventId );
                this.DeleteEventVariances( eventId );
                this.DeleteEventData( eventId );

                // update the caching mechanism
                RequestCache<WebEventData>.Invalidate(CacheKey(eventId, RequestInformation.ContentLanguage), "JallavikWebEvent");
            }
            catch ( Exception ex )
            {
                throw ex;
            }
        }

        /// <summary>
        /// Internal function that deletes the row in the webeventData table
        /// </summary>
        /// <param name="eventId"></param>
        private void DeleteEventData( long eventId )
        {
            // Delete event data for it's specified ID in calendar.
            using ( SqlConnection connection = new SqlConnection( RequestInformation.ConnectionString ) )
            {
                using ( SqlCommand command = connection.CreateCommand() )
                {
                    // Removes the scheduling row for eventId only. The callers delete the content
                    // item separately.
                    command.CommandText = Proc_DeleteWebEventData;
                    command.CommandType = CommandType.StoredProcedure;
                    command.Parameters.Add( SqlDbParameter.SqlInParameter( "eventId", eventId, DbType.Int64, 8 ) );

                    connection.Open();
                    command.ExecuteNonQuery();
                }
            }
        }

        /// <summary>
        /// Deletes all variances of an event... called when original event is deleted
        /// </summary>
        /// <param name="eventId"></param>
        public virtual void DeleteEventVariances(long eventId)
        {
            // Variance ids come from a stored procedure keyed on the parent id. Each variance is
            // checked in if needed, deleted as content, has its scheduling row removed and its
            // cache entry cleared under the current language. An exception on one variance is
            // caught, so the loop goes on with the next.
            Collection<long> r = this.GetVarianceIdList( eventId );
            foreach (long varianceId in r)
            {
                try
                {
                    if ( (string)this.EkContentRef.GetContentStatev2_0( varianceId )[ "ContentStatus" ] == "O" )
                    {
                        VB.Collection permissions = EkContentRef.CanIv2_0( varianceId, "content" );
                        if ( permissions.Contains( "CanIApprove" ) && (bool)permissions[ "CanIApprove" ] )
                        {
                            EkContentRef.TakeOwnership( varianceId );
                        }

                        this.CheckEventIn( varianceId, -1 );
                    }

                    new DeleteContentBehavior( this.RequestInformation ).Delete( varianceId );
                    this.DeleteEventData( varianceId );

                    // update the caching mechanism
                    RequestCache<WebEventData>.Invalidate(CacheKey(varianceId, RequestInformation.ContentLanguage), "JallavikWebEvent");
                }
                catch
                {
                }
            }
        }
        #endregion

        #region GetEvent
        /// <summary>
        /// Gets a web event
        /// </summary>
        /// <param name="eventId">Event Id</param>
        /// <returns>WebEvent with all required properties filled</returns>
        public virtual WebEvent GetEvent( long eventId, int languageId )
        {
            // A non-preview read, so the request cache may answer without a database call.
            return this.GetEvent( eventId, languageId, false );
        }

        /// <summary>
        /// Gets a web event
        /// </summary>
        /// <param name="eventId">Event Id</param>
        /// <returns>WebEvent with all required properties filled</returns>
        public virtual WebEvent GetEvent( long eventId, int languageId, bool Preview )
        {
            // The cache is checked first but used only for non-preview reads. A hit is wrapped in
            // a new WebEvent bound to this request, without querying the database.
            WebEventData data = RequestCache<WebEventData>.Get(CacheKey(eventId, languageId), "JallavikWebEvent");
            if (data != null && !Preview)
            {
                return new WebEvent(RequestInformation, data);
            }


            // Begin with a list of all properties we want to retreive: the stored proc will determine permissions and
            // exclude any from the list we don't have rights to:
            bool retrieveAllMetadata = true;

            // create a new WebEvent to hold data gathered from the database
            WebEvent webEvent = null;
            List<ContentMetaData> metadataList = new List<ContentMetaData>();

            // Create command and parmaeters.
            try
            {
                using ( SqlConnection connection = new SqlConnection( RequestInformation.ConnectionString ) )
                {
                    using ( SqlCommand command = connection.CreateCommand() )
                    {
                        // Preview reads use a separate procedure; the parameters are otherwise
                        // identical.
                        if ( Preview )
                        {
                            command.CommandText = Proc_GetEventPreview;
                        }
                        else
                        {
                            command.CommandText = Proc_GetEvent;
                        }

                        command.CommandType = CommandType.StoredProcedure;

                        command.Parameters.Add( SqlDbParameter.SqlInParameter( "eventId", eventId, DbType.Int64, 8 ) );
                        command.Parameters.Add( SqlDbParameter.SqlInParameter( "user_id", m_objRI.CallerId, DbType.Int64, 8 ) );
                        command.Parameters.Add( SqlDbParameter.SqlInParameter( "eventLanguage", languageId, DbType.Int64, 8 ) );
                        command.Parameters.Add( SqlDbParameter.SqlInParameter( "defaultLanguage", m_objRI.DefaultContentLanguage, DbType.Int32, 4 ) );
                        command.Parameters.Add( SqlDbParameter.SqlInParameter( "retrieveMetadata", retrieveAllMetadata, DbType.Boolean, 4 ) );

                        // Execute stored procedure.
                        connection.Open();
                        using ( DbDataReader dataReader = command.ExecuteReader() )
                        {
                            // Zero rows leave webEvent null, and null is then returned and not
                            // cached.
                            if ( dataReader.Read() )
                            {
                                webEvent = GetEventFromReader( dataReader );

                                // GetEventFromReader also returns null when the work-area
                                // permission test fails; the metadata result set is then skipped.
                                if (webEvent != null)
                                {
                                    // go to second result set and build meta arrays
                                    if ( retrieveAllMetadata )
                                    {
                                        // Metadata rows come in the second result set. All of them
                                        // belong to this one event, so every row is attached.
                                        dataReader.NextResult();
                                        while ( dataReader.Read() )
                                        {
                                            metadataList.Add( this.GetMetadataFromReader( dataReader ) );
                                        }
                                    }
                                    webEvent.MetaData = metadataList.ToArray();
                                }

                            }
                        }

                    }
                }

            }
            catch ( Exception ex )
            {
                // need to deal with custom error here
                SqlException sqlEx = ex as SqlException;
                // SQL Server uses error number 50000 for messages raised with custom text. This
                // becomes a general exception that carries the SQL error as its inner exception.
                // Other errors are logged and rethrown unchanged.
                if ( sqlEx != null && sqlEx.Number == 50000 )
                {
                    // Proc returned custom error message.  This means the event ID was invalid, or we don't have
                    // permission to view the event.  In either case, return a graceful error:
                    throw new Exception( "Event does not exist or user does not have permission to view event.", sqlEx );
                }
                else
                {
                    Log.WriteError( ex );
                    throw;
                }
            }

            // Add to cache if this isn't a preview version of the event
            if ( Preview == false && webEvent != null )
            {
                // Cached under the id and language read from the row. A row returned in a language
                // other than the one requested is therefore cached under that language.
                RequestCache<WebEventData>.Insert(CacheKey(webEvent.Id, webEvent.LanguageId), "JallavikWebEvent", (WebEventData) webEvent );
            }

            return webEvent;
        }
        #endregion

        #region Event Listing and Searching

        public virtual List<WebEventData> GetEventList( long calendarId, DateTime startUtc, DateTime endUtc, EventReturnType eventType )
        {
            // The convenience overloads fill in eventId -1 (no single event), an empty taxonomy
            // list, the request's content language at call time, and preview, archive and metadata
            // off. They all end in the ten-argument form.
            return GetEventList( calendarId, -1, startUtc, endUtc, eventType, new List<long>() );
        }

        public virtual List<WebEventData> GetEventList( long calendarId, DateTime startUtc, DateTime endUtc, EventReturnType eventType, bool preview )
        {
            return GetEventList( calendarId, -1, startUtc, endUtc, eventType, new List<long>(), preview, false );
        }

        public virtual List<WebEventData> GetEventList(long calendarId, long eventId, DateTime startUtc, DateTime endUtc, EventReturnType eventType)
        {
            return GetEventList(calendarId, eventId, startUtc, endUtc, eventType, new List<long>(), false, false);
        }

        public virtual List<WebEventData> GetEventList(long calendarId, long eventId, DateTime startUtc, DateTime endUtc, EventReturnType eventType, bool preview)
        {
            return GetEventList(calendarId, eventId, startUtc, endUtc, eventType, new List<long>(), preview, false);
        }

        public virtual List<WebEventData> GetEventList( long calendarId, long eventId, DateTime startUtc, DateTime endUtc, EventReturnType eventType, List<long> taxonomyList )
        {
            return GetEventList( calendarId, eventId, startUtc, endUtc, eventType, taxonomyList, RequestInformation.ContentLanguage, false, false );
        }

        public virtual List<WebEventData> GetEventList( long calendarId, long eventId, DateTime startUtc, DateTime endUtc, EventReturnType eventType, List<long> taxonomyList, bool preview, bool includeMetaData = false )
        {
            return GetEventList( calendarId, eventId, startUtc, endUtc, eventType, taxonomyList, RequestInformation.ContentLanguage, preview, includeMetaData );
        }

        public virtual List<WebEventData> GetEventList( long calendarId, long eventId, DateTime startUtc, DateTime endUtc, EventReturnType eventType, List<long> taxonomyList, int LangID, bool preview, bool includeMetaData = false )
        {
            return GetEventList( calendarId, eventId, startUtc, endUtc, eventType, taxonomyList, LangID, preview, false, includeMetaData );
        }

        public virtual List<WebEventData> GetEventList( long calendarId, long eventId, DateTime startUtc, DateTime endUtc, EventReturnType eventType, List<long> taxonomyList, int LangID, bool preview, bool archive, bool includeMetaData = false )
        {
            // Without taxonomy ids, the whole request goes to GetEventList2 as one query. With
            // ids, definitions and variances are fetched by separate queries and concatenated,
            // definitions first.
            List<WebEventData> retval = new List<WebEventData>();

            // if we don't need to do taxonomy functions, do not use the taxonomy sp.
            if ( taxonomyList == null || taxonomyList.Count == 0 )
            {
                
                var result2 = this.GetEventList2( calendarId, eventId, startUtc, endUtc, eventType, taxonomyList, LangID, preview, archive, includeMetaData );
                return result2;
            }

            if ( eventType == EventReturnType.EventDefinitions || eventType == EventReturnType.Both )
            {

                retval.AddRange( this.GetEventList2( calendarId, eventId, startUtc, endUtc, EventReturnType.EventDefinitions, taxonomyList, LangID, preview, archive, includeMetaData ) );
                

            }

            if ( eventType == EventReturnType.Variances || eventType == EventReturnType.Both )
            {
                // Variances are fetched with an empty taxonomy list, so they are not filtered by
                // taxonomy.
                retval.AddRange(this.GetEventList2( calendarId, eventId, startUtc, endUtc, EventReturnType.Variances, new List<long>(), LangID, preview, archive, includeMetaData ));
                
            }

            return retval;
        }

        public  List<WebEventData> GetEventList2( long calendarId, long eventId, DateTime startUtc, DateTime endUtc, EventReturnType eventType, List<long> taxonomyList, int LangID, bool preview, bool archive, bool includeMetaData = false )
        {
            // Runs two statements on one connection. The first is a sweep that applies end-date
            // actions to expired content in this calendar and language; the second is the event
            // list procedure. Rows become WebEvents through GetEventFromReader, and rows it
            // rejects are left out.
            List<WebEventData> retval = new List<WebEventData>();
            string taxonomyCriteria = "";
            if ( taxonomyList != null && taxonomyList.Count > 0 )
            {
                // Taxonomy ids are joined with commas: 5, 9 and 12 become "5,9,12". With no ids
                // the parameter is an empty string.
                taxonomyCriteria = string.Join(",", taxonomyList.ConvertAll<string>(l => l.ToString()).ToArray());
            }
            List <long> IdList = new List<long>();
            List<int> langIds = new List<int>();
            try
            {
                using ( SqlConnection connection = new SqlConnection( RequestInformation.ConnectionString ) )
                {
                    using ( SqlCommand command = connection.CreateCommand() )
                    {
                        SqlParameter folderId = new SqlParameter();
                        folderId.ParameterName = "@folderId";
                        folderId.Value = calendarId;

                        SqlParameter contentLanguage = new SqlParameter();
                        contentLanguage.ParameterName = "@contentLanguage";
                        contentLanguage.Value = LangID;

                        // Selects content in this folder and language whose end date has passed in
                        // UTC, with end_date_action 1, status 'A' and a content_type other than 3.
                        command.CommandText = "select content_id from content where folder_id = @folderId and content_language = @contentLanguage and end_date_action = 1 and end_date < GETUTCDATE() and content_type <> 3 and content_status = 'A'";
                        command.Parameters.Add(folderId);
                        command.Parameters.Add(contentLanguage);

                        connection.Open();
                        using (DbDataReader expireReader = command.ExecuteReader(CommandBehavior.CloseConnection))
                        {
                            while (expireReader.Read())
                            {
                                IdList.Add(Convert.ToInt64(expireReader[0]));
                                // Each id is paired with LangID in a parallel array, because
                                // DoEndDateAction reads ids and languages position by position.
                                langIds.Add(LangID);
                            }
                        }

                        // The sweep runs before listing, so expired items are processed before the
                        // list is read. It is called even when IdList is empty.
                        this.EkContentRef.DoEndDateAction(IdList.ToArray(), langIds.ToArray(), false);

                        // Clears the sweep's parameters so the procedure call starts with none of
                        // them.
                        command.Parameters.Clear();

                        if (preview)
                        {
                            command.CommandText = Proc_GetEventListPreview;
                        }
                        else
                        {
                            command.CommandText = Proc_GetEventList;
                        }

                        command.CommandType = CommandType.StoredProcedure;

                        command.Parameters.Add(SqlDbParameter.SqlInParameter("includeMetaData", includeMetaData, DbType.Boolean, 1));

                        command.Parameters.Add(SqlDbParameter.SqlInParameter("folder_id", calendarId, DbType.Int64, 8));

                        // A non-positive eventId is sent as 0.
                        if (eventId > 0)
                        {
                            command.Parameters.Add(SqlDbParameter.SqlInParameter("event_id", eventId, DbType.Int64, 8));
                        }
                        else
                        {
                            command.Parameters.Add(SqlDbParameter.SqlInParameter("event_id", 0, DbType.Int64, 8));
                        }
                        command.Parameters.Add(SqlDbParameter.SqlInParameter("lang_id", LangID, DbType.Int32, 4));
                        command.Parameters.Add(SqlDbParameter.SqlInParameter("user_id", m_objRI.CallerId, DbType.Int64, 8));
                        command.Parameters.Add(SqlDbParameter.SqlInParameter("startutc", startUtc, DbType.DateTime, 8));
                        command.Parameters.Add(SqlDbParameter.SqlInParameter("endutc", endUtc, DbType.DateTime, 8));

                        // EventReturnType sets the definitions/variances flags: definitions only
                        // gives 1/0, variances only gives 0/1, and any other value, including
                        // Both, gives 1/1.
                        if ( eventType == EventReturnType.EventDefinitions )
                        {
                            command.Parameters.Add( SqlDbParameter.SqlInParameter( "get_definitions", 1, DbType.Boolean, 1 ) );
                            command.Parameters.Add( SqlDbParameter.SqlInParameter( "get_variances", 0, DbType.Boolean, 1 ) );
                        }
                        else if (eventType == EventReturnType.Variances)
                        {
                            command.Parameters.Add( SqlDbParameter.SqlInParameter( "get_definitions", 0, DbType.Boolean, 1 ) );
                            command.Parameters.Add( SqlDbParameter.SqlInParameter( "get_variances", 1, DbType.Boolean, 1 ) );
                        }
                        else
                        {
                            command.Parameters.Add( SqlDbParameter.SqlInParameter( "get_definitions", 1, DbType.Boolean, 1 ) );
                            command.Parameters.Add( SqlDbParameter.SqlInParameter( "get_variances", 1, DbType.Boolean, 1 ) );
                        }
                        // Row window 0 to 10000 is sent to the procedure.
                        command.Parameters.Add(SqlDbParameter.SqlInParameter("first_record", 0, DbType.Int32, 4));
                        command.Parameters.Add(SqlDbParameter.SqlInParameter("last_record", 10000, DbType.Int32, 4));
                        command.Parameters.Add(SqlDbParameter.SqlInParameter("taxlist", taxonomyCriteria, DbType.String, 2000));
                        command.Parameters.Add(SqlDbParameter.SqlInParameter("get_archive", archive, DbType.Boolean, 1));



                        // The connection must be opened again, because the first reader was
                        // created with CloseConnection and closed it when disposed.
                        connection.Open();
                        using ( DbDataReader dataReader = command.ExecuteReader( CommandBehavior.CloseConnection ) )
                        {
                            while ( dataReader.Read() )
                            {
                                WebEvent eventDef = GetEventFromReader( dataReader );
                                if ( eventDef != null )
                                {
                                    retval.Add( eventDef );
                                }
                            }

                            if ( includeMetaData )
                            {
                                // When metadata is requested, the next result set holds metadata
                                // rows, and each is attached to the event with the same id and
                                // language. Rows for events not in retval, such as ones
                                // GetEventFromReader rejected, are dropped.
                                if ( dataReader.NextResult() )
                                {
                                    // attach each metadata row to its event
                                    while ( dataReader.Read() )
                                    {
                                        ContentMetaData metaData = GetMetadataFromReader( dataReader );

                                        long EventId = EkFunctions.ReadDbLong( dataReader[ "cm_content_id" ] );
                                        long langId = EkFunctions.ReadDbLong( dataReader[ "content_language" ] );
                                        WebEventData eventDef = retval.Find( match => match.Id == EventId && match.LanguageId == langId );
                                        if ( eventDef != null )
                                        {
                                            // For every row, the event's array is copied into a
                                            // list, extended by one entry and turned back into an
                                            // array. The order of entries follows the result set.
                                            List<ContentMetaData> metaDataList = new List<ContentMetaData>();

                                            if ( eventDef.MetaData != null )
                                            {
                                                metaDataList = new List<ContentMetaData>( eventDef.MetaData );
                                            }
                                            metaDataList.Add( metaData );
                                            eventDef.MetaData = metaDataList.ToArray();
                                        }
                                    }
                                }
                            }


                        }
                    }

                }

                return retval;
            }
            catch ( Exception ex )
            {
                // Any failure, including one in the expiry sweep, is logged and rethrown wrapped
                // in ApplicationException.
                Log.WriteError( ex );
                throw new ApplicationException( "An error occured while retrieving the Event list.", ex );
            }
        }

        public virtual List<WebEventData> GetEventList( EventTaxonomyCriteria criteria )
        {
            string filter;
            string orderBy;
            // Builds a paged query from the criteria. Start and end filters are taken out, the
            // rest become SQL through GenerateSql and the column map, and a time window plus
            // privacy and read checks are appended. Variances take part only as children of
            // matching definitions, because the isVariance argument is false.
            string eventSql = this.GetEventSqlString( criteria.PagingInfo.RecordsPerPage != int.MaxValue, false );
            List<WebEventData> events = new List<WebEventData>();
            Dictionary<EventProperty, string> columnMap = this.GetColumnMap();

            try
            {
                using ( SqlConnection connection = new SqlConnection( this.RequestInformation.ConnectionString ) )
                {
                    using ( SqlCommand command = connection.CreateCommand() )
                    {
                        DateTime startTime = DateTime.MinValue;
                        DateTime endTime = DateTime.MinValue;

                        // Start and end filter values may be a DateTime or a string that
                        // DateTime.Parse accepts.
                        CriteriaFilter<EventProperty> filterConstraint = criteria.FindFieldFilter(EventProperty.StartTimeUtc);

                        if (filterConstraint != null)
                        {
                            startTime = filterConstraint.Value is DateTime ? (DateTime)filterConstraint.Value : DateTime.Parse((string)filterConstraint.Value);
                        }

                        filterConstraint = criteria.FindFieldFilter(EventProperty.EndTimeUtc);

                        if (filterConstraint != null)
                        {
                            endTime = filterConstraint.Value is DateTime ? (DateTime)filterConstraint.Value : DateTime.Parse((string)filterConstraint.Value);
                        }

                        // Find any date filtering, and remove it because the SQL generator cannot handle it.
                        criteria.FilterGroups.ForEach(group => group.Filters.RemoveAll(item => (item.Field == EventProperty.StartTimeUtc || item.Field == EventProperty.EndTimeUtc)));

                        criteria.GenerateSql(command, columnMap, out filter, out orderBy);

                        // The filter always ends ready for another condition: " WHERE <filters>
                        // AND " or just " WHERE ".
                        if (filter.Length > 0)
                        {
                            filter = " WHERE " + filter + " AND ";
                        }
                        else
                        {
                            filter = " WHERE ";
                        }

                        // The time window applies only when both a start and an end were given.
                        // With only one of them, no time condition is added.
                        if (startTime > DateTime.MinValue && endTime > DateTime.MinValue)
                        {
                            filter += GetTimeFrameCriteria(startTime, endTime, command) + " AND ";
                        }

                        // Keeps rows that are public, or private but allowed for the current user
                        // by dbo.IsAllowed. In the work area, dbo.CanReadContent must also pass.
                        filter += "(private = 0 OR (private = 1 and dbo.IsAllowed(EventId, content_language," + m_objRI.UserId.ToString() + ") = 1 ))";
                        if ( RequestInformation.WorkAreaOperationMode )
                        {
                            filter += "and dbo.CanReadContent(Eventid, content_language," + m_objRI.UserId.ToString() + ") = 1 ";
                        }

                        if (orderBy.Length > 0)
                        {
                            orderBy = " ORDER BY " + orderBy;
                        }
                        else
                        {
                            // Without a requested sort order, rows are numbered by Eventid, so
                            // paging has a fixed order.
                            orderBy = " ORDER BY Eventid ";
                        }

                        int beginRow = criteria.PagingInfo.StartRow;
                        int endRow = criteria.PagingInfo.EndRow;
                        command.CommandType = CommandType.Text;

                        // {0} and {1} take the first and last row numbers, {2} the ORDER BY used
                        // by ROW_NUMBER, and {3} the WHERE clause. Example: StartRow 11 and EndRow
                        // 20 return rows numbered 11 through 20.
                        command.CommandText = string.Format(eventSql,
                            beginRow,
                            endRow,
                            orderBy,
                            filter);

                        connection.Open();

                        using ( DbDataReader dataReader = command.ExecuteReader( CommandBehavior.CloseConnection ) )
                        {
                            while ( dataReader.Read() )
                            {
                                WebEvent item = this.GetEventFromReader( dataReader );

                                if ( item != null )
                                {
                                    events.Add( item );
                                }

                                // Every row carries the same total count, so TotalRecords ends up
                                // holding it. With no rows, it keeps its earlier value.
                                criteria.PagingInfo.TotalRecords = int.Parse( dataReader[ "TotalRows" ].ToString() );
                            }
                        }
                    }
                }
            }
            catch ( Exception ex )
            {
                Log.WriteError( ex );
                throw new ApplicationException( "An error occured while retrieving the Event list.", ex );
            }

            return events;
        }

        public virtual List<WebEventData> GetEventList( Criteria<EventProperty> criteria )
        {
            // Taxonomy criteria are sent to the overload above. Plain criteria go through the same
            // steps with one difference in the query template.
            if (criteria is EventTaxonomyCriteria)
            {
                return GetEventList(criteria as EventTaxonomyCriteria);
            }

            string filter;
            string orderBy;
            string eventSql = string.Empty;
            List<WebEventData> events = new List<WebEventData>();
            Dictionary<EventProperty, string> columnMap = this.GetColumnMap();

            try
            {
                using ( SqlConnection connection = new SqlConnection( this.RequestInformation.ConnectionString ) )
                {
                    using ( SqlCommand command = connection.CreateCommand() )
                    {
                        DateTime startTime = DateTime.MinValue;
                        DateTime endTime = DateTime.MinValue;

                        CriteriaFilter<EventProperty> filterConstraint = criteria.FindFieldFilter(EventProperty.StartTimeUtc);

                        if (filterConstraint != null)
                        {
                            startTime = filterConstraint.Value is DateTime ? (DateTime) filterConstraint.Value : DateTime.Parse( (string) filterConstraint.Value );
                        }

                        filterConstraint = criteria.FindFieldFilter(EventProperty.EndTimeUtc);

                        if (filterConstraint != null)
                        {
                            endTime = filterConstraint.Value is DateTime ? (DateTime) filterConstraint.Value : DateTime.Parse((string) filterConstraint.Value );
                        }

                        // Find any date filtering, and remove it because the SQL generator cannot handle it.
                        criteria.FilterGroups.ForEach(group => group.Filters.RemoveAll(item => (item.Field == EventProperty.StartTimeUtc || item.Field == EventProperty.EndTimeUtc)));

                        // When the criteria filter on IsVariance, the template leaves out its
                        // IsVariance = 0 condition so variances can match directly;
                        // GetVarianceList depends on this.
                        if (criteria.FindFieldFilter(EventProperty.IsVariance) != null)
                        {
                            eventSql = this.GetEventSqlString(true, true);
                        }
                        else
                        {
                            eventSql = GetEventSqlString(true, false);
                        }

                        criteria.GenerateSql(command, columnMap, out filter, out orderBy);

                        if (filter.Length > 0)
                        {
                            filter = " WHERE " + filter + " AND ";
                        }
                        else
                        {
                            filter = " WHERE ";
                        }

                        if (startTime > DateTime.MinValue && endTime > DateTime.MinValue)
                        {
                            filter += GetTimeFrameCriteria(startTime, endTime, command) + " AND ";
                        }

                        filter += "(private = 0 OR (private = 1 and dbo.IsAllowed(EventId, content_language," + m_objRI.UserId.ToString() + ") = 1 ))";
                        if ( RequestInformation.WorkAreaOperationMode )
                        {
                            filter += "and dbo.CanReadContent(Eventid, content_language," + m_objRI.UserId.ToString() + ") = 1 ";
                        }

                        if (orderBy.Length > 0)
                        {
                            orderBy = " ORDER BY " + orderBy;
                        }
                        else
                        {
                            orderBy = " ORDER BY Eventid ";
                        }

                        int beginRow = criteria.PagingInfo.StartRow;
                        int endRow = criteria.PagingInfo.EndRow;
                        command.CommandType = CommandType.Text;

                        command.CommandText = string.Format(eventSql,
                            beginRow,
                            endRow,
                            orderBy,
                            filter);

                        connection.Open();

                        using ( DbDataReader dataReader = command.ExecuteReader( CommandBehavior.CloseConnection ) )
                        {
                            while ( dataReader.Read() )
                            {
                                WebEvent item = this.GetEventFromReader( dataReader );
                                if ( item != null )
                                {
                                    events.Add( item );
                                }
                                criteria.PagingInfo.TotalRecords = int.Parse( dataReader[ "TotalRows" ].ToString() );
                            }
                        }
                    }
                }
            }
            catch ( Exception ex )
            {
                Log.WriteError( ex );
                throw new ApplicationException( "An error occured while retrieving the Event list.", ex );
            }

            return events;
        }

        

        public List<WebEventData> GetVarianceList(long eventId)
        {
            // Finds variances of eventId: rows whose ParentEventId is eventId, whose own id
            // differs from it and whose IsVariance is 1. The results are limited to the request's
            // language when that is above zero.
            C.Criteria<EventProperty> criteria = new C.Criteria<EventProperty>();
            criteria.AddFilter(EventProperty.EventId, C.CriteriaFilterOperator.NotEqualTo, eventId);
            criteria.AddFilter(EventProperty.ParentEventId, C.CriteriaFilterOperator.EqualTo, eventId.ToString());
            criteria.PagingInfo.RecordsPerPage = 10000; // set it high - that way we get all available records.
            criteria.AddFilter( EventProperty.IsVariance, C.CriteriaFilterOperator.EqualTo, 1 );
            if ( this.RequestInformation.ContentLanguage > 0 )
            {
                criteria.AddFilter( EventProperty.LanguageId, C.CriteriaFilterOperator.EqualTo, this.RequestInformation.ContentLanguage );
            }
            return this.GetEventList( criteria );
        }

        private Collection<long> GetVarianceIdList(long eventId)
        {
            Collection<long> r = new Collection<long>();

            // Runs the variance id procedure with the parent id as its only argument and returns
            // the EventId column of each row, in result order.
            using ( DbDataReader dataReader = base.ExecSQLReturnDR( string.Format("Exec {0} {1}", Proc_GetVarianceIdList, eventId.ToString()), null ) )
            {
                while (dataReader.Read())
                {
                    long varianceId = EkFunctions.ReadDbLong(dataReader["EventId"]);
                    r.Add(varianceId);
                }
            }

            return r;
        }

        #endregion

        #region Helper Function

        #region new checkIn and CheckOut...

        public virtual void CheckEventOut( long eventId, int languageId )
        {
            try
            {
                // A positive languageId switches the request language and builds a new EkContent
                // for it; both are put back after the check-out. A value of 0 or less works in the
                // current language.
                int oldLanguageId = RequestInformation.ContentLanguage;
                if ( languageId > 0 )
                {
                    this.RequestInformation.ContentLanguage = languageId;
                    this._ekContent = new EkContent( this.RequestInformation );
                }

                // For status "S", a user allowed to approve first takes ownership. An error while
                // taking ownership is caught, and the check-out is attempted anyway.
                if ( (string)this.EkContentRef.GetContentStatev2_0( eventId )[ "ContentStatus" ] == "S" )
                {
                    VB.Collection permissions = EkContentRef.CanIv2_0( eventId, "content" );
                    if ( permissions.Contains( "CanIApprove" ) && (bool)permissions[ "CanIApprove" ] )
                    {
                        try
                        {
                            EkContentRef.TakeOwnership( eventId );
                        }
                        catch { }
                    }
                }

                this.EkContentRef.CheckContentOutv2_0(eventId);

                if ( languageId > 0 )
                {
                    this.RequestInformation.ContentLanguage = oldLanguageId;
                    this._ekContent = new EkContent( this.RequestInformation );
                }
            }
            catch ( Exception ex )
            {

                throw ex;
            }
        }

        public virtual void CheckEventIn( long eventId, int languageId )
        {
            // Same language switch and restore as CheckEventOut, around a check-in with an empty
            // comment.
            int oldLanguageId = RequestInformation.ContentLanguage;
            if ( languageId > 0 )
            {
                this.RequestInformation.ContentLanguage = languageId;
                this._ekContent = new EkContent( this.RequestInformation );
            }


            EkContentRef.CheckIn( eventId, "" );

            if ( languageId > 0 )
            {
                this.RequestInformation.ContentLanguage = oldLanguageId;
                this._ekContent = new EkContent( this.RequestInformation );
            }

        }
        #endregion

        #region Event Data (8.0)

        /// <summary>
        /// Store the 8.0 information in the XML field of the html of the content object.
        /// </summary>
        /// <param name="eventData">Event to store</param>
        protected static void SaveEventDataXml(WebEventData eventData)
        {
            // Html receives the serialized event, so this must run after every field that belongs
            // in the XML has been set.
            eventData.Html = GetEventDataXml(eventData);
        }

        protected static string GetEventDataXml(WebEventData eventData)
        {
            // Serialization is delegated to EventPersistenceManager. Update uses this to rebuild
            // Html without first writing to eventData.Html.
            return EventPersistenceManager.GetEventDataXml(eventData);
        }

        /// <summary>
        /// Load the 8.0 event data from the Xml in the Html field
        /// </summary>
        /// <remarks>
        /// We are loading this on every call so that the definitive source is the Xml
        /// even if we just pull the event list we want the complete event definition 
        /// </remarks>
        protected static void LoadEventDataXml(WebEventData eventData)
        {
            // Reads event details back from Html, so Html must already hold the row's content. A
            // missing display title then falls back to the title.
            EventPersistenceManager.LoadEventData(eventData);

            // set display title - for backward compatibility not all events contain display_title
            if (String.IsNullOrEmpty(eventData.DisplayTitle))
            {
                eventData.DisplayTitle = eventData.Title;
            }
        }
        #endregion

        #region Metadata Options
        /// <summary>
        /// Build a metadata XML string from the Metadata Array property of IContentData
        /// </summary>
        /// <param name="eventData">Web Event Object</param>
        /// <returns>Meta XML for the populated Meta Data in the object</returns>
        public static string getMetaXML(WebEventData eventData)
        {
            // Example: one entry with Id 7 and Text "Hall" gives <metadata><meta
            // id="7">Hall</meta></metadata>. A null array gives an empty string, and an empty
            // array gives only the metadata element. Text is inserted without escaping.
            StringBuilder MetaXML = new StringBuilder();
            if (eventData.MetaData != null)
            {
                MetaXML.Append("<metadata>");

                // format xml text to store in db
                foreach (ContentMetaData metaData in eventData.MetaData)
                {
                    MetaXML.AppendFormat("<meta id=\"{0}\">{1}</meta>", metaData.Id.ToString(), metaData.Text);
                }

                MetaXML.Append("</metadata>"); ;
            }
            return MetaXML.ToString();
        }

        /// <summary>
        /// Make sure the address field is consistent with the metadata field
        /// First settting takes precendence
        /// </summary>
        /// <param name="eventData"></param>
        /// <param name="MetaXML"></param>
        private void EqualizeAddresses(ref WebEventData eventData, ref string MetaXML)
        {
            // Keeps Location in step with the address metadata entry whose type id is
            // WebCalendar.AddressMetaTypeId. If the entry is absent, nothing changes. If only one
            // side has a value, it is copied to the other; if both hold different values, neither
            // changes.
            string result = "";
            string eventAddress = eventData.Location;

            // metadata address extraced from hardcoded value - v8.0 specs say that this value should remain hardcoded: no provisions for
            // customized settings are made.
            long addressTypeId = WebCalendar.AddressMetaTypeId;

            // This partial string is used as a regex pattern. It holds only quotes, digits and
            // '>', so it matches literally.
            string metaAddressIdPartialString = "id=\"" + addressTypeId.ToString() + "\">";
            if (System.Text.RegularExpressions.Regex.IsMatch(MetaXML, metaAddressIdPartialString))
            {
                // Getting the Meta address with a regex
                string metaAddressRegexString = "id=\"" + addressTypeId.ToString() + "\">([\\s\\S]+?)<";

                // The lazy group captures from after the opening tag up to the next '<'; for <meta
                // id="N">Main Hall</meta> it captures "Main Hall". The group needs at least one
                // character, so an empty element captures "</meta>" up to the following tag, and
                // the check below turns that into an empty result.
                System.Text.RegularExpressions.Match oMatch = System.Text.RegularExpressions.Regex.Match(MetaXML, metaAddressRegexString);
                if (oMatch != null && oMatch.Groups.Count > 1)
                {
                    result = oMatch.Groups[1].Value;
                    if (result == "</meta>")
                    {
                        result = "";
                    }
                }

                // compare and replace
                if (eventAddress != result)
                {
                    // if less then chop xml
                    if (eventAddress == string.Empty && result != string.Empty)
                    {
                        // Location empty and metadata filled: the metadata value becomes the
                        // location. A null Location does not count as empty here, so it stays
                        // null.
                        eventData.Location = result; // this will be saved below


                    }

                    // if greater then add xml
                    if (result == string.Empty && !string.IsNullOrEmpty(eventAddress))
                    {
                        // Metadata empty and Location filled: the location is inserted where the
                        // group starts, right after the opening tag. <meta id="N"></meta> becomes
                        // <meta id="N">Main Hall</meta>.
                        MetaXML = MetaXML.Insert(oMatch.Groups[1].Index, eventAddress); // this will be saved below
                    }
                }
            }
        }
        #endregion

        private Dictionary<EventProperty, String> GetColumnMap()
        {
            // Maps each EventProperty to its EventListView column for Criteria.GenerateSql. Start
            // and end times are in the map, but their filters are removed before GenerateSql runs
            // and are handled by GetTimeFrameCriteria instead. A new dictionary is built on every
            // call.
            return new Dictionary<EventProperty, String>(){
                { EventProperty.EventId,          "EventId" },
                { EventProperty.FolderId,         "folder_id" }, //we are searching folder id not calendar id
                { EventProperty.LanguageId,       "content_language" },
                { EventProperty.Status   ,        "content_status" },
                { EventProperty.Title,            "content_title" },
                { EventProperty.EditorLastName,   "last_edit_fname" },
                { EventProperty.EditorFirstName , "last_edit_lname" },
                { EventProperty.DateModified,     "last_edit_date" },
                { EventProperty.DateCreated,      "date_created" },
                { EventProperty.Description,      "Description" },
                { EventProperty.StartTimeUtc,     "StartTimeUtc" },
                { EventProperty.EndTimeUtc,       "EndTimeUtc" },
                { EventProperty.Duration,         "Duration" },
                { EventProperty.IsAllDay,         "IsAllDay" },
                { EventProperty.IsCancelled,      "IsCancelled" },
                { EventProperty.IsVariance,       "IsVariance" },
                { EventProperty.Location,         "Location"},
                { EventProperty.EndDate,          "RecurrenceEndDate"},
                { EventProperty.ParentEventId,    "ParentEventId"},
                { EventProperty.ReccurrenceType,  "RecurrenceType"},
                { EventProperty.Multiple,         "Multiple"},
                { EventProperty.OriginatingTimeZone,      "OriginatingTimeZone"},
                { EventProperty.EditorComment,          "last_edit_comment"},
                { EventProperty.EndDate1,          "end_date"},
                { EventProperty.StartTimeLocal,          "go_live"},
                { EventProperty.EventData,          "content_html"},
                { EventProperty.IsPublished,          "published"},
                { EventProperty.UserId,          "user_id"},
                { EventProperty.XMLConfigurationId,          "xml_config_id"},
                { EventProperty.Teaser,          "content_teaser"},
                { EventProperty.TemplateConfigurationId,          "template_id"},
                { EventProperty.Image,          "image"}
            };
        }

        private string GetTimeFrameCriteria(DateTime startUtc, DateTime endUtc, SqlCommand command)
        {
            // Matches events that start inside the window or span its start. It also matches
            // recurring types below 5 whose recurrence covers the start or that began before it
            // with Intervals above zero, and type 5 (yearly, per the inline notes) subject to a
            // month test. The text refers to @start and @end.
            var timeFrameTemplate = @"
                    (
		                --Fixed Events in time period
		                StartTimeUtc BETWEEN @start AND @end OR @start BETWEEN StartTimeUtc AND EndTimeUtc
		                --DAILY,WEEKLY,MONTHLY RECURRENCE
		                OR
		                ( 
			                RecurrenceType < 5
			                AND @start BETWEEN StartTimeUtc AND RecurrenceEndDate
			                OR (
								StartTimeUtc < @start
								AND Intervals > 0
							)
		                )
		                --YEARLY RECURRENCE
		                OR (
						    RecurrenceType = 5
						    AND (
							    (@start BETWEEN StartTimeUtc AND RecurrenceEndDate)
							    OR (
								    StartTimeUtc < @start
								    AND Intervals > 0
							    )
						    )
						    AND (
							    (MONTH(@start) <= MONTH(@end)) AND (MonthOfYear BETWEEN MONTH(@start) AND MONTH(@end))
							    OR ( MonthOfYear >= MONTH(@end) AND MonthOfYear <= MONTH(@start) )
							    OR ( DATEDIFF(YY, @start, @end) >= 1 )
						    )
                        )
	                )";


            // The window reaches SQL only through these two parameters, which are added to the
            // caller's command.
            SqlParameter startDate = new SqlParameter( "start", startUtc );
            SqlParameter endDate = new SqlParameter( "end", endUtc );
            command.Parameters.Add( startDate );
            command.Parameters.Add( endDate );

            return string.Format( timeFrameTemplate, startUtc, endUtc );
        }


        private string GetEventSqlString(bool includeCount = true, bool isVariance = false)
        {
            
            // Builds a recursive CTE. The anchor selects EventListView rows matching the filter in
            // {3}, and the recursive part adds variances whose parent is already in the set with
            // the same language. List numbers the rows with the ORDER BY from {2} and counts all
            // rows through a window over the constant TotalRecords column; the final select keeps
            // rows {0} to {1}.
            var eventSql = @"with EventsAndVariances as (
                            select
                                 [EventId],[StartTimeUtc],[EndTimeUtc],[IsAllDay],[Location],[parentEventId],[IsVariance],[IsCancelled],[RecurrenceId]
				                ,[RecurrenceType],[RecurrenceEndDate],[Multiple],[DayOfWeekMask],[OriginatingTimeZone],[Intervals],[DayOfPeriod]
				                ,[MonthOfYear],[Content_Language],[Content_Title],[Content_html],[Content_Status],[Date_Created],[Last_Edit_lName]
				                ,[Last_Edit_fName],[Last_Edit_Comment],[Last_Edit_Date],[User_Id],[Folder_Id],[Content_Teaser],[Published],[Go_Live]
				                ,[End_Date],[xml_config_id],[Template_Id],[inherit_permissions],[FolderPath],[filename],[image]
                                ,0 as TotalRecords
                            from EventListView
                           {3}";

            if (!isVariance)
            {
                // Without variance filtering, the anchor takes definitions only, so variances
                // appear only through their parents. This relies on {3} being a complete WHERE
                // clause ending in a condition.
                eventSql += @" AND IsVariance = 0 ";
            }
            
            eventSql += @"
                           
                        union all
                        	select
                                 v.[EventId],v.[StartTimeUtc],v.[EndTimeUtc],v.[IsAllDay],v.[Location],v.[parentEventId],v.[IsVariance],v.[IsCancelled],v.[RecurrenceId]
		                        ,v.[RecurrenceType],v.[RecurrenceEndDate],v.[Multiple],v.[DayOfWeekMask],v.[OriginatingTimeZone],v.[Intervals],v.[DayOfPeriod]
		                        ,v.[MonthOfYear],v.[Content_Language],v.[Content_Title],v.[Content_html],v.[Content_Status],v.[Date_Created],v.[Last_Edit_lName]
		                        ,v.[Last_Edit_fName],v.[Last_Edit_Comment],v.[Last_Edit_Date],v.[User_Id],v.[Folder_Id],v.[Content_Teaser],v.[Published],v.[Go_Live]
		                        ,v.[End_Date],v.[xml_config_id],v.[Template_Id],v.[inherit_permissions],v.[FolderPath],v.[filename], v.[image]
                                ,0 as TotalRecords
	                        from EventListView v
	                        inner join EventsAndVariances e on e.EventId = v.parentEventId and e.Content_Language = v.Content_Language
	                        WHERE 
		                        v.IsVariance = 1
                        ),
                        List as
                        (

                                            select 
                                                    ROW_NUMBER() OVER ( {2})  AS Row
                                                    ,count(*) over (partition by TotalRecords) as TotalRows                              
                                                    , *            
                                             FROM  EventsAndVariances

                        )

                        select * from List WHERE(Row >= {0} And Row <= {1})";
                
            

            return eventSql;
        }

        private string CacheKey(long eventID, long langID)
        {
            // Example: event 42 in language 2 gives "42~2". Add, Update, GetEvent and the deletes
            // all build keys this way, so each language version has its own cache entry.
            return eventID.ToString() + "~" + langID.ToString();
        }

        /// <summary>
        /// Update the folder subscription information for an event: retrieve the
        /// subscription information for the folder the permissions are inherited from,
        /// then assign those subscriptions to the event
        /// </summary>
        /// <param name="folderID"></param>
        /// <param name="eventId"></param>
        private void UpdateFolderSubscriptions(long folderID, long eventId)
        {
            SubscriptionPropertiesData subscriptionData = null;
            VB.Collection folderSubscriptions = null;
            List<long> subscriptionIds = new List<long>();
            long providerFolderId = folderID;

            // Subscriptions come from the folder that folderID inherits its permissions from,
            // which replaces the initial value. If that folder has no subscriptions, neither the
            // subscription properties nor any ids are copied.
            providerFolderId = EkContentRef.GetFolderInheritedFrom(folderID);
            folderSubscriptions = EkContentRef.GetSubscriptionsForFolder(providerFolderId);
            subscriptionData = EkContentRef.GetSubscriptionPropertiesDataForFolder(providerFolderId);

            if (folderSubscriptions.Count > 0)
            {
                foreach (VB.Collection subscription in folderSubscriptions)
                {
                    // Entries without an "id" key are skipped. The id is unboxed as long, so it
                    // must be stored as a long.
                    if (subscription.Contains("id"))
                    {
                        subscriptionIds.Add((long)subscription["id"]);
                    }
                }

                // create subscription properties for the new event
                if (subscriptionData != null)
                {
                    EkContentRef.UpdateSubscriptionPropertiesForContent(eventId, subscriptionData);
                }

                // assign the subscriptions to the new event
                EkContentRef.UpdateSubscriptionsForContent(eventId, subscriptionIds);
            }
        }

        /// <summary>
        /// Apply the permission inheritance and privacy settings of an event
        /// </summary>
        /// <param name="eventData"></param>
        private void EnableEventPrivacySettings( WebEventData eventData )
        {
            // A caller counts as admin through the IsAdmin permission or the EditCalendar role for
            // this item; for anyone else nothing changes. Settings are compared with the published
            // version of the item, so only differences from it are applied.
            bool isAdmin = _ekContent.IsAllowed( eventData.Id, 0, "users", "IsAdmin", 0 ) || _ekContent.IsARoleMemberForContent( (long)EkEnumeration.CmsRoleIds.EditCalendar, eventData.Id, RequestInformation.CallerId, false );
            var oldContentData = _ekContent.GetContentById(eventData.Id, EkContent.ContentResultType.Published);

            if ( isAdmin && !eventData.IsPermissionsInherited )
            {
                VB.Collection parameters = new VB.Collection();

                // Inheritance is broken only while the published item still inherits. The private
                // flag is toggled only when it differs from the published one.
                if ( oldContentData.IsPermissionsInherited )
                {
                    parameters.Add( eventData.Id, "ItemID", null, null );
                    parameters.Add( "content", "RequestType", null, null );

                    _ekContent.DisableItemInheritancev2_0( parameters );
                }

                // IsPrivate is ignored by the SQL if inh_perm is set
                if (oldContentData.IsPrivate != eventData.IsPrivate)
                {
                    parameters = new VB.Collection();
                    parameters.Add( eventData.Id.ToString(), "ItemID", null, null );
                    parameters.Add( "content", "RequestType", null, null );

                    if ( eventData.IsPrivate == false )
                    {
                        _ekContent.DisableItemPrivateSettingv2_0( parameters );
                    }
                    else
                    {
                        _ekContent.EnableItemPrivateSettingv2_0( parameters );
                    }
                }
            }
            else if (isAdmin && eventData.IsPermissionsInherited && !oldContentData.IsPermissionsInherited)
            {
                // Switching back to inherited permissions also clears the private flag.
                VB.Collection parameters = new VB.Collection();
                parameters.Add( eventData.Id, "ItemID", null, null );
                parameters.Add( "content", "RequestType", null, null );

                _ekContent.EnableItemInheritancev2_0( parameters );

                parameters = new VB.Collection();
                parameters.Add( eventData.Id.ToString(), "ItemID", null, null );
                parameters.Add( "content", "RequestType", null, null );
                _ekContent.DisableItemPrivateSettingv2_0( parameters );
            }
        }

        private WebEvent GetEventFromReader( DbDataReader reader )
        {
            // Turns one event row into a WebEvent, or returns null when the row must be hidden.
            // Column values are read first, then recurrence and content properties, and the event
            // XML in Html is applied last.
            long id = EkFunctions.ReadDbLongNumber( reader[ "EventId" ], 0 );

            string absPath = "";

            // Outside an HTTP request the path stays empty, so the permission test below always
            // applies. The path is lowercased, so the match ignores case.
            if (System.Web.HttpContext.Current != null)
            {
                absPath = System.Web.HttpContext.Current.Request.Url.AbsolutePath.ToLowerInvariant();
            }

            // A row is dropped only when all four hold: work-area mode is on, the path lacks
            // "icalgenerator", the item does not inherit permissions, and the caller lacks
            // ReadOnly access. The list methods skip null results, and GetEvent returns the null.
            if (RequestInformation.WorkAreaOperationMode && !absPath.Contains("icalgenerator") && ((int)reader["inherit_permissions"] == 0) && (!this.EkContentRef.IsAllowed( id, 0, "content", "ReadOnly", RequestInformation.CallerId )))
            {
                return null;
            }

            WebEvent retVal = new WebEvent();
            retVal.Id = id;
            retVal.Title = reader[ "content_title" ].ToString();
            retVal.Html = reader[ "content_html" ].ToString();
            retVal.Status = reader[ "content_status" ].ToString();
            retVal.FolderId = EkFunctions.ReadDbLongNumber( reader[ "folder_id" ], 0 );
            retVal.LanguageId = EkFunctions.ReadDbWholeNumber( reader[ "content_language" ] );
            retVal.EditorFirstName = reader[ "last_edit_fname" ].ToString();
            retVal.EditorLastName = reader[ "last_edit_lname" ].ToString();
            retVal.DateModified = EkFunctions.ReadDbDate( reader[ "last_edit_date" ] );
            retVal.DateCreated = EkFunctions.ReadDbDate( reader[ "date_created" ] );
            retVal.EventStartUtc = EkFunctions.ReadDbDate( reader[ "StartTimeUtc" ] );
            retVal.EventEndUtc = EkFunctions.ReadDbDate( reader[ "EndTimeUtc" ] );
            retVal.IsAllDay = EkFunctions.ReadDbBool( reader[ "IsAllDay" ] );
            retVal.IsCancelled = EkFunctions.ReadDbBool( reader[ "IsCancelled" ] );
            retVal.IsVariance = EkFunctions.ReadDbBool( reader[ "IsVariance" ] );
            retVal.ParentEventId = EkFunctions.ReadDbLong( reader[ "parentEventId" ] );
            retVal.UserId = EkFunctions.ReadDbLong( reader[ "user_id" ] );
            retVal.Location = reader[ "Location" ].ToString();
            // Path is the folder path with the title appended.
            retVal.Path = reader["FolderPath"].ToString() + retVal.Title;

            // If we are doing this on the back end, these properties will be filled out from the database query.
            try
            {
                // These columns are read only if present. A missing column throws, and the three
                // properties keep their defaults.
                retVal.CurrentEditor = EkFunctions.ReadDbLong( reader[ "CurrentUser" ] );
                retVal.CanEdit = EkFunctions.ReadDbBool( reader[ "CanEdit" ] );
                retVal.CanDelete = EkFunctions.ReadDbBool( reader[ "CanDelete" ] );
            }
            catch (System.Exception){}

            #region Event Recurrence (8.0 only)
            retVal.Recurrence = GetRecurrenceFromReader( reader );
            #endregion Event Recurrence (8.0 only)

            // Fills the remaining content fields, reading some columns again, and sets Html, which
            // LoadEventDataXml needs next.
            LoadContentPropertiesFromReader( retVal, reader );

            #region Event Data (8.0 only)
            LoadEventDataXml( retVal );
            #endregion Event Data (8.0 only)

            // The WebEvent keeps this object's request information.
            retVal.RequestInformation = this.RequestInformation;

            return retVal;
        }

        private RecurrenceData GetRecurrenceFromReader( DbDataReader reader )
        {
            // Rebuilds RecurrenceData from the row by choosing the factory for RecurrenceType,
            // then sets start, end and id. The time zone and interval count are set only for
            // recurring types.
            RecurrenceData data = null;
            // Keep start and end so we can default day_of_month
            RecurrenceType type = (RecurrenceType)EkFunctions.ReadDbWholeNumber( reader[ "RecurrenceType" ] );

            DateTime start = EkFunctions.ReadDbDate( reader[ "StartTimeUtc" ] );
            DateTime end = EkFunctions.ReadDbDate( reader[ "RecurrenceEndDate" ] );

            switch ( type )
            {
                case RecurrenceType.Daily:
                    // A zero weekday mask means every N days, with N taken from multiple. A
                    // non-zero mask means the listed weekdays.
                    if (EkFunctions.ReadDbWholeNumber(reader["DayOfWeekMask"]) == 0)
                    {
                        data = RecurrenceData.CreateDailyRecurrence(EkFunctions.ReadDbWholeNumber(reader["multiple"]));
                    }
                    else
                    {
                        data = RecurrenceData.CreateDailyRecurrence((RecurrenceDaysOfWeek)EkFunctions.ReadDbWholeNumber(reader["DayOfWeekMask"]));
                    }
                    break;
                case RecurrenceType.Weekly:
                    data = RecurrenceData.CreateWeeklyRecurrence( EkFunctions.ReadDbWholeNumber( reader[ "multiple" ] ), (RecurrenceDaysOfWeek)EkFunctions.ReadDbWholeNumber( reader[ "DayOfWeekMask" ] ) );
                    break;
                case RecurrenceType.MonthlyByDate:
                    int monthlyByDateDay = EkFunctions.ReadDbWholeNumber( reader[ "DayOfPeriod" ] );
                    // A stored day of 0 falls back to the start's day of month; a start on the
                    // 14th gives day 14.
                    if (monthlyByDateDay == 0)
                    {
                        monthlyByDateDay = start.Day;
                    }
                    data = RecurrenceData.CreateMonthlyByDateRecurrence( EkFunctions.ReadDbWholeNumber( reader[ "multiple" ] ), monthlyByDateDay );
                    break;
                case RecurrenceType.MonthlyByDay:
                    int monthlyByDayDay = EkFunctions.ReadDbWholeNumber( reader[ "DayOfPeriod" ] );
                    if (monthlyByDayDay == 0)
                    {
                        monthlyByDayDay = start.Day;
                    }
                    //When we want to make this last day of month 
                    if (monthlyByDayDay > (int)RecurrenceDayOfMonth.Fourth)
                    {
                        // A position beyond RecurrenceDayOfMonth.Fourth is built as a by-date
                        // monthly recurrence with that value, not as an nth weekday.
                        data = RecurrenceData.CreateMonthlyByDateRecurrence( EkFunctions.ReadDbWholeNumber( reader[ "multiple" ] ), monthlyByDayDay );
                    }
                    else
                    {
                        data = RecurrenceData.CreateMonthlyByDayRecurrence( EkFunctions.ReadDbWholeNumber( reader[ "multiple" ] ), (RecurrenceDayOfMonth)monthlyByDayDay, (RecurrenceDaysOfWeek)EkFunctions.ReadDbWholeNumber( reader[ "DayOfWeekMask" ] ) );
                    }
                    break;
                case RecurrenceType.Yearly:
                    int yearlyDay = EkFunctions.ReadDbWholeNumber( reader[ "DayOfPeriod" ] );
                    // Yearly rows with no weekday mask, or with a position beyond Fourth, repeat
                    // by date in MonthOfYear. Otherwise they repeat on an nth weekday of that
                    // month.
                    if ( EkFunctions.ReadDbWholeNumber( reader[ "DayOfWeekMask" ] ) == 0 || yearlyDay > (int)RecurrenceDayOfMonth.Fourth)
                    {

                        data = RecurrenceData.CreateYearlyRecurrence( EkFunctions.ReadDbWholeNumber( reader[ "multiple" ] ), EkFunctions.ReadDbWholeNumber( reader[ "MonthOfYear" ] ), EkFunctions.ReadDbWholeNumber( reader[ "DayOfPeriod" ] ));
                    }
                    else
                    {
                        data = RecurrenceData.CreateYearlyRecurrence( EkFunctions.ReadDbWholeNumber( reader[ "multiple" ] ), EkFunctions.ReadDbWholeNumber( reader[ "MonthOfYear" ] ), (RecurrenceDayOfMonth)EkFunctions.ReadDbWholeNumber( reader[ "DayOfPeriod" ] ), (RecurrenceDaysOfWeek)EkFunctions.ReadDbWholeNumber( reader[ "DayOfWeekMask" ] ) );
                    }
                    break;
                // Any unrecognized type value also ends up non-recurring.
                case RecurrenceType.NonRecurring:
                default:
                    data = RecurrenceData.CreateNonRecurrence();
                    break;
            }
            // Every type takes its end from RecurrenceEndDate and its start from StartTimeUtc.
            data.EndDateUtc = end;
            data.StartDateUtc = start;
            data.Id = EkFunctions.ReadDbLong( reader[ "RecurrenceId" ], 0 );
            if ( type != RecurrenceType.NonRecurring )
            {
                data.OriginatingTimeZone = Jallavik.Cms.Common.TimeZoneInfo.GetTimeZoneInfo( reader[ "OriginatingTimeZone" ].ToString() );
                data.Intervals = EkFunctions.ReadDbWholeNumber( reader[ "Intervals" ] );
            }
            return data;

        }

        private ContentMetaData GetMetadataFromReader( DbDataReader reader )
        {
            // Maps one metadata row. Id comes from cm_type_id and Text from meta_value, and
            // Required is always false.
            ContentMetaData metaData = new ContentMetaData() {
                CaseSensitive = EkFunctions.ReadDbBool( reader[ "meta_case_sensitive" ], true ), 
                DefaultValue = EkFunctions.ReadDbString( reader[ "meta_default" ] ), 
                IsEditable = EkFunctions.ReadDbBool( reader[ "meta_editable" ], 0, true), 
                IsDisplayable = EkFunctions.ReadDbBool( reader[ "meta_display" ],0,true), 
                IsSearchAllowed = EkFunctions.ReadDbBool( reader[ "meta_allow_search" ], 0, true), 
                AllowMultiple = EkFunctions.ReadDbBool( reader[ "allow_multi" ], 0, true), 
                Name = EkFunctions.ReadDbString( reader[ "meta_name" ] ), 
                Title = EkFunctions.ReadDbString( reader[ "meta_name_title" ] ), 
                TagType = EkFunctions.ReadIntegerValue( reader[ "meta_tag_type" ], 0 ) };
            metaData.Id = EkFunctions.ReadDbLong( reader[ "cm_type_id" ], 0 );
            metaData.RemoveDuplicate = EkFunctions.ReadDbBool( reader[ "meta_remove_dups" ], 0, true);
            metaData.Required = false;
            metaData.Separator = EkFunctions.ReadDbString( reader[ "meta_separator" ] );
            metaData.Text = EkFunctions.ReadDbString( reader[ "meta_value" ] );
            metaData.Language = EkFunctions.ReadDbWholeNumber( reader[ "meta_language" ], 0 );
            metaData.SelectableText = EkFunctions.ReadDbString( reader[ "meta_selectabletext" ] );
            metaData.IsSelectableOnly = EkFunctions.ReadDbBool( reader[ "selectable_only" ], 0, true);
            return metaData;
        }


        private void LoadContentPropertiesFromReader( WebEventData eventData, DbDataReader reader )
        {
            eventData.Comment = EkFunctions.ReadDbString( reader[ "last_edit_comment" ] );
            eventData.DateModified = EkFunctions.ReadDbDate( reader[ "last_edit_date" ] );
            // A null end date becomes an empty string. Otherwise it, like go_live below, is
            // formatted for display in the user's time zone, so EndDate and GoLive hold display
            // text rather than UTC values.
            if ( Convert.IsDBNull( reader[ "end_date" ] ) )
            {
                eventData.EndDate = "";
            }
            else
            {
                eventData.EndDate = EkFunctions.FormatDisplayDate( reader[ "end_date" ], RequestInformation.UserTimeZone, "" );
            }
            eventData.FolderId = EkFunctions.ReadDbLong( reader[ "folder_id" ], 0 );
            eventData.GoLive = EkFunctions.FormatDisplayDate( reader[ "go_live" ], RequestInformation.UserTimeZone, "" );
            eventData.Html = EkFunctions.ReadDbString( reader[ "content_html" ] );
            eventData.IsPublished = EkFunctions.ReadDbBool( reader[ "published" ], true);
            eventData.LanguageId = EkFunctions.ReadDbWholeNumber( reader[ "content_language" ] );
            eventData.EditorFirstName = EkFunctions.ReadDbString( reader[ "last_edit_fname" ] );
            eventData.EditorLastName = EkFunctions.ReadDbString( reader[ "last_edit_lname" ] );
            eventData.UserId = EkFunctions.ReadDbLong( reader[ "user_id" ] );
            // XmlConfiguration and TemplateConfiguration must already exist on the object, because
            // only their Id is set.
            eventData.XmlConfiguration.Id = EkFunctions.ReadDbLong( reader[ "xml_config_id" ], 0 );
            eventData.Status = EkFunctions.ReadDbString( reader[ "content_status" ] );
            eventData.Teaser = EkFunctions.ReadDbString( reader[ "content_teaser" ] );
            eventData.TemplateConfiguration.Id = EkFunctions.ReadDbLong( reader[ "template_id" ], 0 );
            eventData.Title = EkFunctions.ReadDbString( reader[ "content_title" ] );
            // Quicklink comes from the filename column.
            eventData.Quicklink = reader["filename"].ToString();
        }

        #endregion

        #region Extensibility Point Strategies

        protected List<WebEventStrategy> StrategyList
        {
            get
            {
                // The strategies registered under "WebEvent" are fetched from ObjectFactory on
                // every access.
                return ObjectFactory.GetStrategyList<WebEventStrategy>( "WebEvent" );
            }
        }

        protected void OnBeforeAdd( WebEventData eventData )
        {
            // Each strategy gets its own CmsEventArgs. CheckCancelAction is then called with this
            // method's name, so a strategy can stop the operation before later strategies run and
            // before anything is saved.
            foreach ( WebEventStrategy u in this.StrategyList )
            {
                CmsEventArgs args = new CmsEventArgs( eventData.Id, this.RequestInformation );
                u.OnBeforeAdd( eventData, args );
                u.CheckCancelAction( MethodBase.GetCurrentMethod().Name, args );
            }
        }

        protected void OnAfterAdd( WebEventData eventData )
        {
            // After hooks only notify strategies; there is no cancel check.
            foreach ( WebEventStrategy u in this.StrategyList )
            {
                CmsEventArgs args = new CmsEventArgs( eventData.Id, this.RequestInformation );
                u.OnAfterAdd( eventData, args );
            }
        }

        protected void OnBeforeUpdate( WebEventData eventData )
        {
            // Same cancel pattern as OnBeforeAdd. Update calls it just before SaveContentv2_0.
            foreach ( WebEventStrategy u in this.StrategyList )
            {
                CmsEventArgs args = new CmsEventArgs( eventData.Id, this.RequestInformation );
                u.OnBeforeUpdate( eventData, args );
                u.CheckCancelAction( MethodBase.GetCurrentMethod().Name, args );
            }
        }

        protected void OnAfterUpdate( WebEventData eventData )
        {
            foreach ( WebEventStrategy u in this.StrategyList )
            {
                CmsEventArgs args = new CmsEventArgs( eventData.Id, this.RequestInformation );
                u.OnAfterUpdate( eventData, args );
            }
        }

        protected void OnBeforeDelete( long id )
        {
            // Same cancel pattern, keyed only by the item id.
            foreach ( WebEventStrategy u in this.StrategyList )
            {
                CmsEventArgs args = new CmsEventArgs( id, this.RequestInformation );
                u.OnBeforeDelete( id, args );
                u.CheckCancelAction( MethodBase.GetCurrentMethod().Name, args );
            }
        }

        protected void OnAfterDelete( long id )
        {
            foreach ( WebEventStrategy u in this.StrategyList )
            {
                CmsEventArgs args = new CmsEventArgs( id, this.RequestInformation );
                u.OnAfterDelete( id, args );
            }
        }

        protected void OnBeforeAddVariance( WebEventData eventData )
        {
            // Add calls this for variances that are not cancelled.
            foreach ( WebEventStrategy u in this.StrategyList )
            {
                CmsEventArgs args = new CmsEventArgs( eventData.Id, this.RequestInformation );
                u.OnBeforeAddVariance( eventData, args );
                u.CheckCancelAction( MethodBase.GetCurrentMethod().Name, args );
            }
        }

        protected void OnAfterAddVariance( WebEventData eventData )
        {
            foreach ( WebEventStrategy u in this.StrategyList )
            {
                CmsEventArgs args = new CmsEventArgs( eventData.Id, this.RequestInformation );
                u.OnAfterAddVariance( eventData, args );
            }
        }
        protected void OnBeforeCancelOccurrence( WebEventData eventData )
        {
            // Add calls this instead of OnBeforeAddVariance when the variance is cancelled, with
            // the same cancel check.
            foreach ( WebEventStrategy u in this.StrategyList )
            {
                CmsEventArgs args = new CmsEventArgs( eventData.Id, this.RequestInformation );
                u.OnBeforeCancelOccurrence( eventData, args );
                u.CheckCancelAction( MethodBase.GetCurrentMethod().Name, args );
            }
        }

        protected void OnAfterCancelOccurrence( WebEventData eventData )
        {
            foreach ( WebEventStrategy u in this.StrategyList )
            {
                CmsEventArgs args = new CmsEventArgs( eventData.Id, this.RequestInformation );
                u.OnAfterCancelOccurrence( eventData, args );
            }
        }
        #endregion
    }

    #endregion
}
