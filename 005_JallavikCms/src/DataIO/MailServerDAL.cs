/*
 * Maps mail server records between database rows and MailServerData objects for code that works
 * through the ICMSDataObjectDAL interface. Read-only properties give the stored procedure names
 * for create, update and delete, the table name and command type for reads, and false for every
 * override flag. GetFromReader turns one row into an object, Parameters turns an object into input
 * parameters, and GetColumnMap ties each MailServerProperty to its column. No state is kept, and
 * the constructor ignores the request information it is given.
 */
using System;
using System.Collections.Generic;
using System.Data;
using Jallavik.Cms;
using Jallavik.Cms.Common;

namespace Jallavik.Cms.DataIO
{
    public class MailServerDAL : ICMSDataObjectDAL<MailServerData, MailServerProperty>
    {
        #region Constructor

        /// <summary>
        /// A MailServerDAL constructor
        /// </summary>
        /// <param name="requestInformation">request info object</param>
        public MailServerDAL(Jallavik.Cms.Common.EkRequestInformation requestInformation)
        {
        }

        #endregion

        #region Members

        /// <summary>
        /// Name of the stored procedure for creating a mail server; the update and delete names
        /// below are returned the same way, as constant strings.
        /// </summary>
        public string PROCCreate
        {
            get { return "cms_MailServer_Create"; }
        }

        public string PROCUpdate
        {
            get { return "cms_MailServer_Update"; }
        }

        public string PROCDelete
        {
            get { return "cms_MailServer_Delete"; }
        }

        /// <summary>
        /// With TableDirect, the text from GetCommandText is read as a table name rather than as
        /// SQL, so reads address the whole MailServer table.
        /// </summary>
        public System.Data.CommandType GetCommandType
        {
            get { return System.Data.CommandType.TableDirect; }
        }

        public string GetCommandText
        {
            get { return "MailServer"; }
        }

        /// <summary>
        /// All five override flags return false; nothing in this class reads them, so changing one
        /// alters only what the property reports.
        /// </summary>
        public bool AddOverride
        {
            get { return false; }
        }

        public bool UpdateOverride
        {
            get { return false; }
        }

        public bool DeleteOverride
        {
            get { return false; }
        }

        public bool GetOverride
        {
            get { return false; }
        }

        public bool GetListOverride
        {
            get { return false; }
        }
        #endregion Members

        #region Helpers

        /// <summary>
        /// Builds one MailServerData from the reader's current row, so the caller must already have
        /// called Read. Every listed column must exist in the result, since each is looked up by
        /// name. The MailServerType integer is cast straight to the enum, so a number with no
        /// matching member still becomes an enum value holding that number.
        /// </summary>
        public MailServerData GetFromReader(IDataReader reader)
        {
            MailServerData data = new MailServerData()
            {
                Id = EkFunctions.ReadDbLong(reader["id"]),
                Name = EkFunctions.ReadDbString(reader["name"]),
                POPServer = EkFunctions.ReadDbString(reader["POPServer"]),
                POPUsername = EkFunctions.ReadDbString(reader["POPUsername"]),
                POPPassword = EkFunctions.ReadDbString(reader["POPPassword"]),
                POPPort = EkFunctions.ReadDbWholeNumber(reader["POPPort"]),
                POPSSL = EkFunctions.ReadDbBool(reader["POPSSL"]),
                SMTPServer = EkFunctions.ReadDbString(reader["SMTPServer"]),
                SMTPUsername = EkFunctions.ReadDbString(reader["SMTPUsername"]),
                SMTPPassword  = EkFunctions.ReadDbString(reader["SMTPPassword"]),
                SMTPPort = EkFunctions.ReadDbWholeNumber(reader["SMTPPort"]),
                SMTPSSL = EkFunctions.ReadDbBool(reader["SMTPSSL"]),
                Type = (Jallavik.Cms.MailServerType)EkFunctions.ReadDbWholeNumber(reader["MailServerType"])
            };
            return data;
        }

        /// <summary>
        /// Produces twelve input parameters covering every field except Id, in the order shown.
        /// Ports and SSL flags go out as DbType.String of size 50, and the type enum is the only
        /// one declared as a 4-byte Int32.
        /// </summary>
        public List<GenericDALParameter> Parameters(MailServerData item)
        {
            return new List<GenericDALParameter>()
            {
                new GenericDALParameter(ParameterDirection.Input, "Name", item.Name, DbType.String, 50),
                new GenericDALParameter(ParameterDirection.Input, "POPServer", item.POPServer, DbType.String, 50),
                new GenericDALParameter(ParameterDirection.Input, "POPUsername", item.POPUsername, DbType.String, 50),
                new GenericDALParameter(ParameterDirection.Input, "POPPassword", item.POPPassword, DbType.String, 50),
                new GenericDALParameter(ParameterDirection.Input, "POPPort", item.POPPort, DbType.String, 50),
                new GenericDALParameter(ParameterDirection.Input, "POPSSL", item.POPSSL, DbType.String, 50),
                new GenericDALParameter(ParameterDirection.Input, "SMTPServer", item.SMTPServer, DbType.String, 50),
                new GenericDALParameter(ParameterDirection.Input, "SMTPUsername", item.SMTPUsername, DbType.String, 50),
                new GenericDALParameter(ParameterDirection.Input, "SMTPPassword", item.SMTPPassword, DbType.String, 50),
                new GenericDALParameter(ParameterDirection.Input, "SMTPPort", item.SMTPPort, DbType.String, 50),
                new GenericDALParameter(ParameterDirection.Input, "SMTPSSL", item.SMTPSSL, DbType.String, 50),
                new GenericDALParameter(ParameterDirection.Input, "MailServerType", item.Type, DbType.Int32, 4)
            };
        }

        /// <summary>
        /// Returns a new dictionary on each call with thirteen entries, including Id, which
        /// Parameters leaves out.
        /// </summary>
        public Dictionary<MailServerProperty, string> GetColumnMap()
        {
            return new Dictionary<MailServerProperty, string>()
            {
                { MailServerProperty.Id, "id" },
                { MailServerProperty.Name, "Name" },
                { MailServerProperty.POPServer, "POPServer" },
                { MailServerProperty.POPUsername, "POPUsername" },
                { MailServerProperty.POPPassword, "POPPassword" },
                { MailServerProperty.POPPort, "POPPort" },
                { MailServerProperty.POPSSL, "POPSSL" },
                { MailServerProperty.SMTPServer, "SMTPServer" },
                { MailServerProperty.SMTPUsername, "SMTPUsername" },
                { MailServerProperty.SMTPPassword, "SMTPPassword" },
                { MailServerProperty.SMTPPort, "SMTPPort" },
                { MailServerProperty.SMTPSSL, "SMTPSSL" },
                { MailServerProperty.Type, "MailServerType" }
            };
        }

        #endregion
    }
}
