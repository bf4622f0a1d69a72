/*
 * Looks up dav users through the SPAuthenticateInfo stored procedure on the default Enterprise
 * Library database. A user name lookup returns the stored password or the user id along with the
 * login identification, and a user id and login token lookup returns the user name. Each method
 * reports success through its bool result. On a missing row, or on an exception while the query
 * runs, it sets its out values to empty or -1, and exceptions are logged rather than thrown.
 */
using System;
using System.Data;
using System.Data.Common;
using System.Data.SqlClient;
using Jallavik.Cms;
using Jallavik.ASM.EkDavProtocol.Logger;
using Microsoft.Practices.EnterpriseLibrary.Data;

namespace Jallavik.ASM.BrameRia.Security
{
    internal class AuthenticateHelper
    {
        public static bool GetPassword(System.Web.HttpApplication app, string username, out string password, out int logintoken)
        {
            // The try also covers creating the database and command, so configuration failures
            // here return false as well.
            try
            {
                DatabaseProviderFactory factory = new DatabaseProviderFactory();
                Database db = factory.CreateDefault();
                DbCommand cmd = db.GetStoredProcCommand(Utilities.SPAuthenticateInfo);
                // Every '_ekdav' occurrence is removed before the lookup, so 'jdoe_ekdav' is
                // looked up as 'jdoe'.
                db.AddInParameter(cmd, "inUserName", DbType.String, Utilities.NormalizeData(username.Replace("_ekdav", "")));
                using (IDataReader dr = db.ExecuteReader(cmd))
                {
                    if (dr.Read())
                    {
                        password = (string)dr["user_pwd"];
                        // Direct casts throw InvalidCastException if a column comes back as
                        // another type; the catch turns that into a false result.
                        logintoken = (int)dr["login_identification"];
                        return true;
                    }
                    else
                    {
                        password = "";
                        logintoken = -1;
                        return false;
                    }
                }
            }
            catch (Exception ex)
            {
                FileLogger.WriteMessage("DigestAuthentication GetPassword " + ex.Message, LogLevel.Error);
                password = "";
                logintoken = -1;
                return false;
            }
        }
		
        public static bool GetUserInfo(string username, out long userId, out int logintoken)
        {
            // Database and command creation sit outside the try, so their exceptions, or a null
            // username reaching Replace, propagate to the caller.
            DatabaseProviderFactory factory = new DatabaseProviderFactory();
            Database db = factory.CreateDefault();
            DbCommand cmd = db.GetStoredProcCommand(Utilities.SPAuthenticateInfo);
            db.AddInParameter(cmd, "inUserName", DbType.String, Utilities.NormalizeData(username.Replace("_ekdav", "")));
            try
            {
                using (IDataReader dr = db.ExecuteReader(cmd))
                {
                    if (dr.Read())
                    {
                        userId = (long)dr["user_id"];
                        logintoken = (int)dr["login_identification"];
                        return true;
                    }
                    else
                    {
                        userId = -1;
                        logintoken = -1;
                        return false;
                    }
                }
            }
            catch (Exception ex)
            {
                FileLogger.WriteMessage("DigestAuthentication GetPassword " + ex.Message, LogLevel.Error);
                userId = -1;
                logintoken = -1;
                return false;
            }
        }

        public static bool GetUserName(long userId, int loginToken, out string userName)
        {
            DatabaseProviderFactory factory = new DatabaseProviderFactory();
            Database db = factory.CreateDefault();
            DbCommand cmd = db.GetStoredProcCommand(Utilities.SPAuthenticateInfo);
            // Sends the id and token instead of a user name to the same procedure, and reads
            // user_name from the first row.
            db.AddInParameter(cmd, "inUserId", DbType.Int64, userId);
            db.AddInParameter(cmd, "inLoginToken", DbType.Int32, loginToken);
            try
            {
                using (IDataReader dr = db.ExecuteReader(cmd))
                {
                    if (dr.Read())
                    {
                        userName = (string)dr["user_name"];
                        return true;
                    }
                    else
                    {
                        userName = "";
                        return false;
                    }
                }
            }
            catch (Exception ex)
            {
                FileLogger.WriteMessage("Autheniticate Helper GetUserName " + ex.Message, LogLevel.Error);
                userName = "";
                return false;
            }
        }
    }
}
