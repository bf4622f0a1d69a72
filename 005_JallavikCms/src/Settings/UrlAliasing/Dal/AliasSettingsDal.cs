/*
 * Reads and writes URL aliasing settings and the list of allowed file extensions through stored
 * procedures, opening a short-lived connection for each call. Settings come back as name/value
 * rows. GetSettings copies each row onto the matching property of a caller-supplied AliasSettings
 * by reflection, then builds the default replacement-character list from the serialized string.
 * Each public method logs a SqlException and rethrows it; other exceptions pass through those
 * catch blocks without being logged. The two settings reads use the request's connection string,
 * while the setting write and every extension method use Utilities.GetConnectionString.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Data;
using System.Data.SqlClient;
using Jallavik.Cms.Common;
using Jallavik.Cms.DataIO;
using Jallavik.Cms.Settings.UrlAliasing.DataObjects;
using System.Reflection;
using System.Web;
using Jallavik.Cms.Settings.UrlAliasing.Exceptions;

namespace Jallavik.Cms.Settings.UrlAliasing.Dal
{
    /// <summary>
    /// Inherits RequestInformation from BaseBusinessDal, which supplies the connection string for
    /// GetSetting and GetSettings.
    /// </summary>
    internal class AliasSettingsDal : BaseBusinessDal
    {
        /// <summary>
        /// Stored procedure names called below; each procedure must accept the parameter names this
        /// class passes to it.
        /// </summary>
        private const string Proc_GetSetting = "cms_UrlAliasGetOneSetting";
        private const string Proc_GetSettings = "cms_UrlAliasGetSettings";
        private const string Proc_SetSetting = "cms_UrlAliasSetSetting";
        private const string Proc_GetFileExtensions = "cms_UrlAliasGetExtensionAll";
        private const string Proc_AddFileExtension = "cms_UrlAliasAddExtension";
        private const string Proc_GetFileExtension = "cms_UrlAliasGetExtension";
        private const string Proc_RemoveFileExtension = "cms_UrlAliasRemoveExtension";



        public AliasSettingsDal(EkRequestInformation requestInformation)
            : base(requestInformation)
        {
        }

        /// <summary>
        /// Returns one setting for a site as a string, read from the Name column. If the procedure
        /// returns no row the result is an empty string; if it returns several rows the loop keeps
        /// the last one.
        /// </summary>
        public string GetSetting(string settingName, long siteID)
        {
            string value = string.Empty;
            try
            {

                // Each method creates and disposes its own connection inside a using block, so no
                // connection is shared between calls.
                using (SqlConnection connection = new SqlConnection(RequestInformation.ConnectionString))
                {
                    using (SqlCommand command = connection.CreateCommand())
                    {
                        command.CommandText = Proc_GetSetting;
                        command.CommandType = CommandType.StoredProcedure;
                        command.CommandTimeout = UrlAliasingConstants.SqlCommandTimeout;
                        // The parameter sizes cap the values at 50 characters for the setting name
                        // and 8 bytes for the 64-bit site id.
                        command.Parameters.Add(SqlDbParameter.SqlInParameter("p_SettingName", settingName, DbType.String, 50));
                        command.Parameters.Add(SqlDbParameter.SqlInParameter("p_SiteI", siteID, DbType.Int64, 8));


                        connection.Open();

                        // CloseConnection ties the connection to the reader, so disposing the
                        // reader closes the connection even before the outer using block ends.
                        using (SqlDataReader reader = command.ExecuteReader(CommandBehavior.CloseConnection))
                        {
                            while (reader.Read())
                            {
                                value = EkFunctions.ReadDbString(reader["Name"]);
                            }
                        }
                    }
                }
            }
            catch (SqlException e)
            {
                // Logs the database error, then rethrows it with its original stack trace so
                // callers still see the failure.
                EkException.LogException(e);
                throw;
            }

            return value;
        }

        /// <summary>
        /// Fills and returns the given AliasSettings for a site, applying every row in order. If a
        /// name appears more than once, its last value wins. Properties that have no row keep
        /// whatever value the caller set.
        /// </summary>
        public AliasSettings GetSettings(long siteID, AliasSettings settings)
        {

            try
            {

                using (SqlConnection connection = new SqlConnection(RequestInformation.ConnectionString))
                {
                    using (SqlCommand command = connection.CreateCommand())
                    {
                        command.CommandText = Proc_GetSettings;
                        command.CommandType = CommandType.StoredProcedure;
                        command.CommandTimeout = UrlAliasingConstants.SqlCommandTimeout;
                        command.Parameters.Add(SqlDbParameter.SqlInParameter("p_SiteID", siteID, DbType.Int64, 8));



                        connection.Open();

                        using (SqlDataReader reader = command.ExecuteReader(CommandBehavior.CloseConnection))
                        {
                            while (reader.Read())
                            {
                                // The helper returns the same object it was given, so this
                                // reassignment keeps settings pointing at one instance across all
                                // rows.
                                settings = GetSettingsFromReader(reader, settings);
                            }
                        }
                    }
                }
            }
            catch (SqlException e)
            {
                EkException.LogException(e);
                throw;
            }
            // This runs only after all rows are applied, because it needs DefaultReplaceCharString
            // and DefaultReplacementCharacter to be loaded. It replaces any list the caller passed
            // in.
            settings.DefaultReplaceCharList = getDefaultReplacementCharacters(settings.DefaultReplaceCharString, settings.DefaultReplacementCharacter);


            return settings;


        }

        /// <summary>
        /// Writes one setting value for a site. The value is sent as a string of up to 250
        /// characters, so settings that are not strings reach the database as text.
        /// </summary>
        public void SetSetting(string settingName, string settingValue, long siteID)
        {

            try
            {
                using (SqlConnection connection = new SqlConnection(Utilities.GetConnectionString))
                {
                    using (SqlCommand command = connection.CreateCommand())
                    {
                        command.CommandText = Proc_SetSetting;
                        command.CommandType = CommandType.StoredProcedure;
                        command.CommandTimeout = UrlAliasingConstants.SqlCommandTimeout;
                        command.Parameters.Add(SqlDbParameter.SqlInParameter("p_SettingName", settingName, DbType.String, 50));
                        command.Parameters.Add(SqlDbParameter.SqlInParameter("p_SettingValue", settingValue, DbType.String, 250));
                        command.Parameters.Add(SqlDbParameter.SqlInParameter("p_SiteID", siteID, DbType.Int64, 8));
                        // The procedure reports a one-character change type through this
                        // parameter; the method does not read it back.
                        command.Parameters.Add(SqlDbParameter.SqlOutParameter("p_ChangeType", "", DbType.String, 1));




                        connection.Open();
                        command.ExecuteNonQuery();

                    }
                }




            }

            catch (SqlException e)
            {

                EkException.LogException(e);

                throw;
            }
        }

        /// <summary>
        /// Returns every stored extension together with its id, in the order the procedure returns
        /// them, or an empty list when there are none.
        /// </summary>
        public List<FileExtension> GetFileExtensions()
        {
            List<FileExtension> extensions = new List<FileExtension>();


            try
            {
                using (SqlConnection connection = new SqlConnection(Utilities.GetConnectionString))
                {
                    using (SqlCommand command = connection.CreateCommand())
                    {
                        command.CommandText = Proc_GetFileExtensions;
                        command.CommandType = CommandType.StoredProcedure;
                        command.CommandTimeout = UrlAliasingConstants.SqlCommandTimeout;


                        connection.Open();

                        using (SqlDataReader reader = command.ExecuteReader(CommandBehavior.CloseConnection))
                        {
                            while (reader.Read())
                            {
                                FileExtension extension = new FileExtension();
                                extension.Extension = EkFunctions.ReadDbString(reader["FileExtension"]);
                                extension.Id = EkFunctions.ReadDbLong(reader["FileExtensionId"]);
                                extensions.Add(extension);
                            }
                        }
                    }
                }
            }
            catch (SqlException e)
            {
                EkException.LogException(e);
                throw;
            }
            return extensions;
        }

        /// <summary>
        /// Runs the same procedure as GetFileExtensions but keeps only the extension text, for
        /// callers that need no ids.
        /// </summary>
        public List<string> GetFileExtensionsOnly()
        {
            List<string> extensions = new List<string>();

            try
            {
                using (SqlConnection connection = new SqlConnection(Utilities.GetConnectionString))
                {
                    using (SqlCommand command = connection.CreateCommand())
                    {
                        command.CommandText = Proc_GetFileExtensions;
                        command.CommandType = CommandType.StoredProcedure;
                        command.CommandTimeout = UrlAliasingConstants.SqlCommandTimeout;


                        connection.Open();

                        using (SqlDataReader reader = command.ExecuteReader(CommandBehavior.CloseConnection))
                        {
                            while (reader.Read())
                            {
                                extensions.Add(EkFunctions.ReadDbString(reader["FileExtension"]));
                            }
                        }
                    }
                }
            }
            catch (SqlException e)
            {
                EkException.LogException(e);

                throw;
            }
            return extensions;
        }

        /// <summary>
        /// Deletes one extension by id. The procedure reports its result through P_ReturnCd, and a
        /// value of -1, meaning the extension is still in use, is turned into an
        /// OperationInvalidException.
        /// </summary>
        public void DeleteExtension(long extensionId)
        {
            try
            {


                using (SqlConnection connection = new SqlConnection(Utilities.GetConnectionString))
                {
                    using (SqlCommand command = connection.CreateCommand())
                    {
                        int outValue = 0;
                        command.CommandText = Proc_RemoveFileExtension;
                        command.CommandType = CommandType.StoredProcedure;
                        command.CommandTimeout = UrlAliasingConstants.SqlCommandTimeout;
                        command.Parameters.Add(SqlDbParameter.SqlInParameter("P_FileExtensionId", extensionId, DbType.Int64, 8));
                        // This parameter goes both in and out: the procedure overwrites the
                        // initial 0 with its result code, which is read after the call.
                        command.Parameters.Add(SqlDbParameter.SqlInOutParameter("P_ReturnCd", outValue, DbType.Int32,4));



                        connection.Open();
                        command.ExecuteNonQuery();
                        outValue = (int) command.Parameters["P_ReturnCd"].Value;
                        if (outValue == -1)
                        {
                            // This exception is not a SqlException, so the catch below lets it
                            // through without logging it.
                            throw new OperationInvalidException("File extension can not be deleted when in use");
                        }

                    }
                }


            }
            catch (SqlException e)
            {

                EkException.LogException(e);
                throw;
            }
        }

        /// <summary>
        /// Inserts an extension and writes the id left in P_FileExtensionId back onto the same
        /// object, which is then returned. For example, an extension passed in with Id 0 comes back
        /// holding the id the procedure set.
        /// </summary>
        public FileExtension AddFileExtension(FileExtension extension)
        {
            try
            {
                using (SqlConnection connection = new SqlConnection(Utilities.GetConnectionString))
                {
                    using (SqlCommand command = connection.CreateCommand())
                    {
                        command.CommandText = Proc_AddFileExtension;
                        command.CommandType = CommandType.StoredProcedure;
                        command.CommandTimeout = UrlAliasingConstants.SqlCommandTimeout;
                        command.Parameters.Add(SqlDbParameter.SqlInOutParameter("P_FileExtensionId", extension.Id, DbType.Int64, 8));
                        // The parameter size limits the extension text to 20 characters.
                        command.Parameters.Add(SqlDbParameter.SqlInParameter("P_FileExtension", extension.Extension, DbType.String, 20));



                        connection.Open();
                        command.ExecuteNonQuery();
                        extension.Id = EkFunctions.ReadDbLong(command.Parameters["P_FileExtensionId"].Value);

                    }
                }


            }
            catch (SqlException exp)
            {
                EkException.LogException(exp);
                throw;
            }
            return extension;
        }

        /// <summary>
        /// Looks up one extension by id. If no row matches, the result is a new FileExtension with
        /// default values rather than null; if several rows come back, the last one wins.
        /// </summary>
        public FileExtension GetFileExtension(long Id)
        {
            FileExtension extension = new FileExtension();
            try
            {
                using (SqlConnection connection = new SqlConnection(Utilities.GetConnectionString))
                {
                    using (SqlCommand command = connection.CreateCommand())
                    {
                        command.CommandText = Proc_GetFileExtension;
                        command.CommandType = CommandType.StoredProcedure;
                        command.CommandTimeout = UrlAliasingConstants.SqlCommandTimeout;
                        command.Parameters.Add(SqlDbParameter.SqlInParameter("P_FileExtensionId", Id, DbType.Int64, 8));


                        connection.Open();
                        command.ExecuteNonQuery();

                        using (SqlDataReader reader = command.ExecuteReader(CommandBehavior.CloseConnection))
                        {
                            while (reader.Read())
                            {
                                extension = GetFileExtensionFromReader(reader);
                            }
                        }
                    }
                }


            }
            catch (SqlException e)
            {

                EkException.LogException(e);
                throw;
            }
            return extension;
        }
        /// <summary>
        /// Maps the FileExtension and FileExtensionId columns. GetFileExtension uses this helper,
        /// while the two list methods read the same columns inline.
        /// </summary>
        private FileExtension GetFileExtensionFromReader(SqlDataReader reader)
        {
            FileExtension extension = new FileExtension()
            {
                Extension = EkFunctions.ReadDbString(reader["FileExtension"]),
                Id =EkFunctions.ReadDbLong(reader["FileExtensionId"])
            };
            return extension;
        }
        /// <summary>
        /// Applies one name/value row to settings by reflection. Name must exactly match a public
        /// property name, including case, or the row is ignored.
        /// </summary>
        private AliasSettings GetSettingsFromReader(SqlDataReader reader, AliasSettings settings)
        {
            try
            {
                string name = EkFunctions.ReadDbString(reader["Name"]);
                PropertyInfo setting = settings.GetType().GetProperty(name);
                if (setting != null)
                {
                    // Only bool, string and int properties are converted from Value. A property of
                    // any other type is left unchanged unless the row is the QueryStringAction
                    // case below.
                    if (setting.PropertyType == typeof(Boolean))
                    {
                        setting.SetValue(settings, EkFunctions.ReadDbBool(reader["Value"]), null);
                    }
                    if (setting.PropertyType == typeof(string))
                    {
                        setting.SetValue(settings, EkFunctions.ReadDbString(reader["Value"]), null);
                    }

                    if (setting.PropertyType == typeof(int))
                    {
                        setting.SetValue(settings, EkFunctions.ReadDbWholeNumber(reader["Value"]), null);
                    }
                    // QueryStringAction is stored as a number and cast to QueryStringActionType;
                    // for example, a stored 1 becomes the enum member whose value is 1.
                    if (name == "QueryStringAction")
                    {
                        setting.SetValue(settings, (EkEnumeration.QueryStringActionType)EkFunctions.ReadDbWholeNumber(reader["Value"]), null);
                    }
                }
            }
            catch (Exception exep)
            {
                // Any failure, such as a value the property cannot hold, is logged and swallowed,
                // so one bad row does not stop the remaining rows from loading.
                EkException.LogException(exep);
            }


            return settings;

        }

        /// <summary>
        /// Turns the serialized default list into ReplacementCharacter entries, one for each piece
        /// between occurrences of Utilities.stringSeparator, all mapped to the same
        /// replacementChar. A null input gives an empty list.
        /// </summary>
        private List<ReplacementCharacter> getDefaultReplacementCharacters(string serialized, string replacementChar)
        {
            List<ReplacementCharacter> replacements = new List<ReplacementCharacter>();
            if(serialized==null)
            {
                return replacements;
            }
            // StringSplitOptions.None keeps empty pieces, so adjacent separators or a trailing
            // separator each add an entry with an empty MatchCharacter. For example, three values
            // joined by two separators produce three entries.
            string[] charList = serialized.Split(Utilities.stringSeparator,StringSplitOptions.None);
            if(charList==null|| charList.Length==0)
            {
                return replacements;
            }
            List<string> cleanCharList = charList.ToList();
            if(cleanCharList==null||cleanCharList.Count==0)
            {
                return replacements;
            }
            foreach(string match in cleanCharList)
            {
                replacements.Add(new ReplacementCharacter()
                {
                    MatchCharacter = match,
                    ReplaceCharacter = replacementChar
                });
            }
            return replacements;
        }
    }
}
