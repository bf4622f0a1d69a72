using System.Collections.Generic;
using System.ServiceModel;
using Jallavik.Cms.Common;
using Jallavik.Cms.Common.Calendar;
using Microsoft.Practices.Unity;
using Criteria = Jallavik.Cms.Common.Calendar.WebCalendarCriteria;

namespace Jallavik.Cms.Framework.Services.Calendar
{
    /// <summary>
    /// Enhanced Service Client for Web Calendar.
    /// </summary>
    public class WebCalendarServiceClient : ServiceClient<IWebCalendar>, IWebCalendar
    {
        /// <summary>
        /// Parameterless constructor used by Unity; it targets WebCalendarService.svc.
        /// </summary>
        [InjectionConstructor]
        public WebCalendarServiceClient()
            : base( "WebCalendarService.svc" )
        {
        }

        public WebCalendarServiceClient(string authenticationToken)
            : base( "WebCalendarService.svc", authenticationToken )
        {
        }

        #region Add

        /// <summary>
        /// Creates a new calendar. The ID property will be assigned the new item.
        /// </summary>
		/// <param name="calendar">The calendar to add to the database.</param>
        /// <returns>The new calendar.</returns>
        public WebCalendarData Add(WebCalendarData calendar)
        {
            try
            {
                WebCalendarData result = this.ServiceInstance.Add( calendar );
                // The new Id is copied onto the caller's calendar too, but the service result is
                // returned here, unlike UserServiceClient.Add, which returns the caller's object.
                calendar.Id = result.Id;

                return result;
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// Creates a new calendar for the specified work space. The ID property will be assigned the new item.
        /// </summary>
        /// <param name="calendar">The calendar to add to the database.</param>
        /// <param name="Type">The working space (type).</param>
        /// <param name="ownerId">The id of the working space.</param>
        /// <returns>The new calendar.</returns>
        public WebCalendarData Add(WebCalendarData calendar, Common.EkEnumeration.WorkSpace Type, long ownerId)
        {
            try
            {
                WebCalendarData result = this.ServiceInstance.Add( calendar, Type, ownerId );
                // Same as above: the caller's object gets the Id while the service's copy is
                // returned.
                calendar.Id = result.Id;

                return result;
            }
            finally
            {
                this.CloseService();
            }
        }

        #endregion

        #region Delete

        public void Delete(long id)
        {
            try
            {
                this.ServiceInstance.Delete( id );
            }
            finally
            {
                this.CloseService();
            }        
        }

        #endregion

        #region GetCalendar

        /// <summary>
        /// Gets information about a single web calendar.
        /// </summary>
        /// <param name="calendarId">The ID of the calendar.</param>
        /// <returns>The web calendar identified by the ID.</returns>
        public WebCalendarData GetCalendar(long calendarId)
        {
            try
            {
                return this.ServiceInstance.GetCalendar( calendarId );
            }
            finally
            {
                this.CloseService();
            }
        }

        #endregion

        #region GetItem

        /// <summary>
        /// Gets information about a single web calendar.
        /// </summary>
        /// <param name="calendarId">The ID of the calendar.</param>
        /// <returns>The web calendar identified by the ID.</returns>
        public WebCalendarData GetItem(long calendarId)
        {
            try
            {
                return this.ServiceInstance.GetItem( calendarId );
            }
            finally
            {
                this.CloseService();
            }
        }

        #endregion

        #region GetData

        /// <summary>
        /// The criteria alias refers to WebCalendarCriteria. A local copy takes the ref result, and
        /// only TotalRecords flows back into the caller's paging info.
        /// </summary>
        public List<WebCalendarData> GetList(Criteria criteria)
        {
            try
            {
                Criteria tmp = criteria;
                List<WebCalendarData> result = this.ServiceInstance.GetListRef( ref tmp );
                criteria.PagingInfo.TotalRecords = tmp.PagingInfo.TotalRecords;
                return result;
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// Routed through GetList so the caller's criteria receives the total rather than being
        /// replaced through the ref.
        /// </summary>
        List<WebCalendarData> IWebCalendar.GetListRef(ref Criteria criteria)
        {
            return GetList( criteria );
        }

        #endregion

        #region GetICalendarFeed
        /// <summary>
        /// Get an iCalendar-compatible string of event and other information.
        /// </summary>
        /// <param name="calendar">The calendar to retrieve.</param>
        /// <returns>An iCalendar-compatible string of event and other information.</returns>
        public string GetICalendarFeed(WebCalendarData calendar)
        {
            // Both feed overloads make one remote call each and close the channel after it.
            try
            {
                return this.ServiceInstance.GetICalendarFeed( calendar );
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// Get an iCalendar-compatible string of event and other information.
        /// </summary>
        /// <param name="calendarId">The calendar to retrieve.</param>
        /// <returns>An iCalendar-compatible string of event and other information.</returns>
        public string GetICalendarFeed(long calendarId)
        {
            try
            {
                return this.ServiceInstance.GetICalendarFeed( calendarId );
            }
            finally
            {
                this.CloseService();
            }
        }
        #endregion

        #region GetPublicCalendar

        /// <summary>
        /// Gets the public calendar of the specified work space.
        /// </summary>
        /// <param name="ownerType">The working space (type).</param>
        /// <param name="ownerId">The id of the working space.</param>
        /// <returns>The public calendar of the specified source.</returns>
        public WebCalendarData GetPublicCalendar(Common.EkEnumeration.WorkSpace ownerType, long ownerId)
        {
            try
            {
                return this.ServiceInstance.GetPublicCalendar( ownerType, ownerId );
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// Gets an public web calendar.
        /// </summary>
        /// <param name="calendarId">The ID of the calendar.</param>
        /// <returns>The public web calendar identified by the ID.</returns>
        public WebCalendarData GetPublicCalendar(long calendarId)
        {
            try
            {
                return this.ServiceInstance.GetPublicCalendar( calendarId );
            }
            finally
            {
                this.CloseService();
            }
        }
        #endregion

        #region Update

        /// <summary>
        /// Writes the information contained in an existing calendar back to the database.
        /// </summary>
        /// <param name="calendar">The calendar to update.</param>
        /// <returns>The updated calendar.</returns>
        public WebCalendarData Update(WebCalendarData calendar)
        {
            try
            {
                return this.ServiceInstance.Update( calendar );
            }
            finally
            {
                this.CloseService();
            }
        }

        #endregion
        
        #region ICmsObject

        /// <summary>
        /// Maps ICmsObject.RequestInformation to the base class property.
        /// </summary>
        EkRequestInformation ICmsObject.RequestInformation
        {
            get
            {
                return RequestInformation;
            }
            set
            {
                RequestInformation = value;
            }
        }

        #endregion ICmsObject
    }
}
