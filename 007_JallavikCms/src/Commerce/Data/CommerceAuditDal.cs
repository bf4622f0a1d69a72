/*
 * Reads commerce audit log entries from the database as pages of CommerceAuditData, driven by a
 * caller-supplied Criteria. GetList has the criteria build the query against the audit view using
 * a property-to-column map. It reads the rows through GetCommerceAuditFromReader, then reads a
 * second result set that holds the total record count for paging. The same column-name constants
 * feed both the criteria map and the reader, so the filter, sort and read columns stay aligned.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Jallavik.Cms.Commerce;
using Jallavik.Cms.Common;
using Jallavik.Cms.Instrumentation;
using System.Data.Common;
using System.Data;

namespace Jallavik.Cms.Commerce.Data
{
    /// <summary>
    /// Class for interacting with the ecom_CommerceAudit tables/views in the database
    /// </summary>
    public class CommerceAuditDal : CommerceDal
    {
        #region Properties

        #region Stored Procedures

        #region Create

        protected const string Proc_CommerceAudit_Create = "ecom_CommerceAudit_Create";

        #endregion

        #region Update

        protected const string Proc_CommerceAudit_Update = "ecom_CommerceAudit_Update";

        #endregion

        #region Delete

        protected const string Proc_CommerceAudit_Delete = "ecom_CommerceAudit_Delete";

        #endregion

        #endregion

        #region View Fields

        /// <summary>
        /// Column names on the audit view. Each serves both as a reader key and as the mapped
        /// column for the matching CommerceAuditProperty, so renaming one here changes both uses.
        /// </summary>
        protected const string View_Field_Id = "logid";
        protected const string View_Field_OrderId = "orderId";
        protected const string View_Field_UserId = "userid";
        protected const string View_Field_IPAddress = "clientIp";
        protected const string View_Field_Message = "message";
        protected const string View_Field_FormattedMessage = "formattedmessage";
        protected const string View_Field_DateCreated = "timestamp";
        protected const string View_Field_Severity = "severity";
        protected const string View_Field_Title = "title";

        #endregion

        #endregion

        #region Constructor

        /// <summary>
        /// Connection handling comes from the base class, configured by the request information.
        /// </summary>
        public CommerceAuditDal(EkRequestInformation requestInformation)
            : base(requestInformation)
        {
        }

        #endregion

        #region Interface Methods

        /// <summary>
        /// Retrieves a list of CommerceAudit entries based on the query criteria provided
        /// </summary>
        /// <param name="criteria">Query criteria</param>
        /// <returns>List of commerce audit entries</returns>
        public List<CommerceAuditData> GetList(Criteria<CommerceAuditProperty> criteria)
        {
            // The map is rebuilt on every call; the criteria uses it to translate properties into
            // view columns when filling the command.
            List<CommerceAuditData> retVal = new List<CommerceAuditData>();
            Dictionary<CommerceAuditProperty, string> columnMap = GetCommerceAuditColumnMap();

            try
            {
                using (Connection = GetInitializedDBConnection())
                using (DbCommand command = GetInitializedDBCommand(Connection))
                {
                    // PopulateCommand writes the query against View_CommerceAudit, which must
                    // return the matching rows first and then a second result set with the total
                    // count.
                    criteria.PopulateCommand(command, columnMap, View_CommerceAudit);

                    Connection.Open();

                    // CloseConnection closes the connection when the reader is disposed.
                    using (DbDataReader reader = command.ExecuteReader(CommandBehavior.CloseConnection))
                    {
                        while (reader.Read())
                        {
                            retVal.Add(GetCommerceAuditFromReader(reader));
                        }
                        // The first column of the second result set's first row is the unpaged
                        // total, stored in criteria.PagingInfo. For example, a page of 20 rows out
                        // of 135 matches leaves 20 items in the list and TotalRecords at 135.
                        reader.NextResult();
                        reader.Read();
                        criteria.PagingInfo.TotalRecords = reader.GetInt32(0);
                    }
                }
            }
            catch (Exception ex)
            {
                // Any failure, including a null criteria, is wrapped in an ApplicationException
                // carrying the retrieval error message, with the original exception as the inner
                // exception.
                EkException.ThrowException(new ApplicationException(Errors.CommerceAudit_ErrorRetrieving, ex));
            }

            return retVal;
        }

        #endregion

        #region Private Methods

        /// <summary>
        /// Retrieves a CommerceAuditData object from a DataReader
        /// </summary>
        /// <param name="reader">DataReader object containing commerce audit data</param>
        /// <returns>CommerceAuditData object with the appropriate properties from the DataReader</returns>
        private CommerceAuditData GetCommerceAuditFromReader(DbDataReader reader)
        {
            // Each column goes through an EkFunctions reader helper keyed by the view field
            // constants; Severity is read as a whole number and cast to AuditLogLevel.
            return new CommerceAuditData
            {
                Id = EkFunctions.ReadDbLong(reader[View_Field_Id]),
                OrderId = EkFunctions.ReadDbLong(reader[View_Field_OrderId]),
                UserId = EkFunctions.ReadDbLong(reader[View_Field_UserId]),
                IPAddress = EkFunctions.ReadDbString(reader[View_Field_IPAddress]),
                Message = EkFunctions.ReadDbString(reader[View_Field_Message]),
                FormattedMessage = EkFunctions.ReadDbString(reader[View_Field_FormattedMessage]),
                DateCreated = EkFunctions.ReadDbDate(reader[View_Field_DateCreated]),
                Severity = (AuditLogLevel)EkFunctions.ReadDbWholeNumber(reader[View_Field_Severity]),
                Title = EkFunctions.ReadDbString(reader[View_Field_Title])
            };
        }

        /// <summary>
        /// Retrieves a column mapping for querying commerce audit data
        /// </summary>
        /// <returns>Dictionary of column mappings. The keys are the CommerceAuditProperty enumeration that is used throughout
        /// the system for CommerceAuditData. The values are the column names on the view used for querying commerce audit data</returns>
        private Dictionary<CommerceAuditProperty, string> GetCommerceAuditColumnMap()
        {
            return new Dictionary<CommerceAuditProperty, string>
            {
                { CommerceAuditProperty.Id, View_Field_Id },
                { CommerceAuditProperty.OrderId, View_Field_OrderId },
                { CommerceAuditProperty.UserId, View_Field_UserId },
                { CommerceAuditProperty.IPAddress, View_Field_IPAddress },
                { CommerceAuditProperty.Message, View_Field_Message },
                { CommerceAuditProperty.FormattedMessage, View_Field_FormattedMessage },
                { CommerceAuditProperty.DateCreated, View_Field_DateCreated },
                { CommerceAuditProperty.Severity, View_Field_Severity },
                { CommerceAuditProperty.Title, View_Field_Title },
            };
        }

        #endregion
    }
}
