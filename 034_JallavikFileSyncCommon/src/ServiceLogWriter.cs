/*
 * Decides whether a message is logged and sends accepted messages to trace output and a file
 * logger. WriteToLog drops a message unless WriteDebugLinesToFile allows logging, its level is
 * within CommonConfig.DebugLogLevel, and no HTTP request is in progress.
 */
using System;
using System.Web;
using System.Diagnostics;
using System.Net;

namespace Jallavik.FileSync.Common
{
    public static class ServiceLogWriter
    {
        public const string ConsoleCategory = "Console";
        public const string DebugCategory = "Debug";

        #region methods
        public static void WriteToLog(string category, string message, bool writeLine = true, int logLevel = 1)
        {
            try
            {
                if (!WriteDebugLinesToFile())
                {
                    return;
                }

                // Lower numbers pass more easily: with a configured level of 2, levels 1 and 2 are
                // logged and level 3 is dropped.
                if (logLevel > CommonConfig.DebugLogLevel())
                {
                    return;
                }

                if (HttpContext.Current != null)
                {
                    return;
                }
                Trace.WriteLine(message);// Always log everything to VS output window
                // When writeLine is false, the message goes to SimpleFileLogger.WriteStatus
                // instead of Write.
                if (writeLine)
                {
                    SimpleFileLogger.Write(message);
                }
                else
                {
                    SimpleFileLogger.WriteStatus(message);
                }
                return;
            }
            catch (Exception ex)
            {
                // Logging failures go to the Windows event log and are not rethrown.
                System.Diagnostics.EventLog.WriteEntry("EWS", ex.ToString());
            }
        }
        /// <summary>
        /// Checks run in order and the first match decides. Logging is off inside an HTTP request
        /// or in an app domain whose name contains securityconfigurator. It is on for hosts passing
        /// the network and host-name checks, unless auto logging is disabled. Otherwise it is on
        /// only when the DebugEnabled app setting parses to an int above 0.
        /// </summary>
        public static bool WriteDebugLinesToFile()
        {
            if (HttpContext.Current != null)
            {
                return false;
            }

            if (AppDomain.CurrentDomain.FriendlyName.ToLower().IndexOf("securityconfigurator") > -1)
            {
                // Suppress writing anything from security configurator
                return false;
            }

            if (!CommonConfig.DisableAutoEWSLoggingWithinJallavik() && SmtpClientHelper.WithinJallavikNetwork())
            {
                // The host-name test is a case-insensitive substring match, so any name containing
                // qa or buildhost- qualifies.
                if (Dns.GetHostName().ToLower().IndexOf("qa") > -1 || Dns.GetHostName().ToLower().IndexOf("buildhost-") > -1)
                {
                    return true;
                }
                if (CommonConfig.JallavikQAServers.Contains(Dns.GetHostName().ToLower()))
                {
                    return true;
                }
            }

            var config = System.Configuration.ConfigurationManager.AppSettings["DebugEnabled"];
            if (string.IsNullOrEmpty(config))
            {
                return false;
            }
            int debugEnabled = 0;
            // For example, "1" enables logging, while "0", "-1" or "true" leave it off.
            if (int.TryParse(config, out debugEnabled) && debugEnabled > 0)
            {
                return true;
            }
            return false;
        }
        #endregion methods
    }
}
