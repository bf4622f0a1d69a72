/*
 * Writes one analytics event by calling the stored procedure usp_BA_saveEvent, opening a new
 * SqlConnection for each call. A site id of -1 is resolved through the base class GetSiteId. The
 * event date is cut to whole seconds, and each field of the event object becomes a typed input
 * parameter. The using blocks dispose the connection and command whether the call succeeds or
 * throws. Exceptions are not caught here, so they reach AnalyticsEventService.Log.
 */
#region using

using System;
using System.Data;
using System.Data.Common;

using Jallavik.Cms;
using Jallavik.Cms.Analytics.InternalSupport.DAL;
using Jallavik.Cms.Common;
using Jallavik.Cms.DataIO;
using Jallavik.Cms.Framework.Analytics.BusinessAnalytics;
using System.Data.SqlClient;

#endregion

namespace Jallavik.Cms.Analytics.InternalSupport.DAL
{
    /// <summary>
    /// Analytics Data Persistence Service
    /// </summary>
    internal class BusinessAnalyticsEventDal : EkDataAccess, IBusinessAnalyticsEventDal
    {
        /// <summary>
        /// Stores name of the stored procedure used to save an event
        /// </summary>
        private const string Proc_saveEvent = "usp_BA_saveEvent";


        /// <summary>
        /// Constructor
        /// </summary>
        public BusinessAnalyticsEventDal(EkRequestInformation requestInformation)
            : base(requestInformation)
        {
            // Kept in this class's own property; every call takes its connection string from it.
            RequestInformation = requestInformation;
        }

        /// <summary>
        /// Saves an analytics event to the datastore
        /// </summary>
        public void Log(IAnalyticsEventData eventObject)
        {
            if (eventObject == null)
            {
                // Null is also rejected here, for callers that reach the data-access object
                // without going through AnalyticsEventService.
                throw new ArgumentException("IAnalyticsEventData cannot be null");
            }

            // The caller's object is changed in place, so after saving it holds the resolved site
            // id instead of -1.
            if (eventObject.SiteId == -1)
            {
                eventObject.SiteId = GetSiteId();
            }

            using (var connection = new SqlConnection(RequestInformation.ConnectionString))
            {
                using (var command = connection.CreateCommand())
                {
                    command.CommandText = Proc_saveEvent;
                    command.CommandType = CommandType.StoredProcedure;

                    // Sizes follow the stored-procedure parameters: up to 200 characters for the
                    // event name and 100 for the visitor id.
                    command.Parameters.Add(SqlDbParameter.SqlCreateParameter("@event_name", eventObject.EventName, DbType.String, 200, ParameterDirection.Input));
                    command.Parameters.Add(SqlDbParameter.SqlCreateParameter("@object_id", eventObject.ObjectId, DbType.Int64, 8, ParameterDirection.Input));
                    command.Parameters.Add(SqlDbParameter.SqlCreateParameter("@language_id", eventObject.LanguageId, DbType.Int32, 4, ParameterDirection.Input));
                    command.Parameters.Add(SqlDbParameter.SqlCreateParameter("@site_id", eventObject.SiteId, DbType.Int64, 8, ParameterDirection.Input));
                    command.Parameters.Add(SqlDbParameter.SqlCreateParameter("@user_id", eventObject.UserId, DbType.Int64, 8, ParameterDirection.Input));
                    command.Parameters.Add(SqlDbParameter.SqlCreateParameter("@visitor_id", eventObject.VisitorId, DbType.String, 100, ParameterDirection.Input));
                    command.Parameters.Add(SqlDbParameter.SqlCreateParameter("@eventCount", eventObject.EventCount, DbType.Int32, 4, ParameterDirection.Input));

                    // strip milli-sec
                    eventObject.EventDate = new DateTime(
                                                                eventObject.EventDate.Year,
                                                                eventObject.EventDate.Month,
                                                                eventObject.EventDate.Day,
                                                                eventObject.EventDate.Hour,
                                                                eventObject.EventDate.Minute,
                                                                eventObject.EventDate.Second);

                    // The truncated value is also written back to the caller's event object; for
                    // example, 10:15:42.873 is stored and sent as 10:15:42.
                    command.Parameters.Add(SqlDbParameter.SqlCreateParameter("@eventDate", eventObject.EventDate, DbType.DateTime, 8, ParameterDirection.Input));
                    // A size of -1 leaves the XML unbounded; Xml arrives as null when
                    // AnalyticsEventService was given empty XML.
                    command.Parameters.Add(SqlDbParameter.SqlCreateParameter("@xml_parameter", eventObject.Xml, DbType.Xml, -1, ParameterDirection.Input));

                    // The connection is opened only after all parameters are built, so it is held
                    // just for the single execution.
                    connection.Open();
                    command.ExecuteNonQuery();
                }
            }
        }

        /// <summary>
        /// Set once in the constructor.
        /// </summary>
        protected EkRequestInformation RequestInformation { get; set; }
    }
}
