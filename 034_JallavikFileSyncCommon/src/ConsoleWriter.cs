using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Runtime.CompilerServices;
using System.Text;
using System.Web;
using Jallavik.Sync.Framework;
using Jallavik.WindowsServices.Common;

namespace Jallavik.FileSync.Common
{
    /// <summary>
    /// All writes are skipped inside an ASP.NET request (HttpContext present), except in
    /// worker-role mode which goes to Trace and debug output only.
    /// </summary>
    public static class ConsoleWriter
    {
        /// <summary>
        /// Writes a line similar to Console.WriteLine
        /// Output is sent to a daily log file.
        /// Also outputs to the DebugWriter (Visual Studio Debugger)
        /// Default log level is LogLevel.Normal
        /// </summary>
        public static void WriteLineWithCallStack(string message, int logLevel = LogLevel.Normal, [CallerLineNumber] int sourceLineNumber = 0, params object[] parameterValues)
        {
            if (HttpContext.Current != null) return;
            WriteLineWithCallStack("info", message, logLevel, sourceLineNumber, parameterValues);
        }

        /// <summary>
        /// Writes a line similar to Console.WriteLine with a specified category
        /// Output is sent to a daily log file.
        /// Also outputs to the DebugWriter (Visual Studio Debugger)
        /// Default log level is LogLevel.Normal
        /// </summary>
        public static void WriteLineWithCallStack(string category, string message, int logLevel = LogLevel.Normal, [CallerLineNumber] int sourceLineNumber = 0, params object[] parameterValues)
        {
            if (HttpContext.Current != null) return;
            WriteLine(category, message, true, logLevel, sourceLineNumber, parameterValues);
        }

        /// <summary>
        /// Writes a line similar to Console.WriteLine with a specified category and optionally prepending the call stack
        /// Output is sent to a daily log file.
        /// Also outputs to the DebugWriter (Visual Studio Debugger)
        /// Default log level is LogLevel.Normal
        /// </summary>
        public static void WriteLine(string category, string message, bool addCallStack, int logLevel = LogLevel.Normal, [CallerLineNumber] int sourceLineNumber = 0, object[] parameterValues = null)
        {
            // Worker-role mode is checked before the HttpContext test, so it also logs during web
            // requests.
            if (ServiceConfiguration.IsWorkerRoleAvailable)
            {
                string messageToWrite = WriterFormatter.FormatMessage(message, addCallStack, category, sourceLineNumber, parameterValues);
                Trace.WriteLine(messageToWrite);
                DebugWriter.WriteLine(messageToWrite);
                return;
            }

            if (HttpContext.Current != null) return;

            try
            {
                string messageToWrite = WriterFormatter.FormatMessage(message, addCallStack, category, sourceLineNumber, parameterValues);
                Console.WriteLine(messageToWrite);
                ServiceLogWriter.WriteToLog("Console", messageToWrite, true, logLevel);
            }
            catch (Exception exc)
            {
                // If formatting or the log file fails, the error goes to the Windows event log
                // under the "EWS" source instead of being thrown.
                EventLog.WriteEntry("EWS", exc.ToString());
            }
        }

        /// <summary>Writes a line under the category named by the message type (e.g. "error").</summary>
        public static void WriteLine(string message, Jallavik.Cloud.Common.ConsoleMessageType messageType)
        {
            WriteLine(messageType.ToString().ToLowerInvariant(), message);
        }

        /// <summary>
        /// Writes a line similar to Console.WriteLine
        /// Output is sent to a daily log file.
        /// Also outputs to the DebugWriter (Visual Studio Debugger)
        /// Default log level is LogLevel.Normal
        /// </summary>
        public static void WriteLine(string message, int logLevel = LogLevel.Normal, [CallerLineNumber] int sourceLineNumber = 0, params object[] parameterValues)
        {
            if (HttpContext.Current != null) return;
            WriteLine("info", message, logLevel, sourceLineNumber, parameterValues);
        }

        /// <summary>
        /// Writes a line similar to Console.WriteLine with a specified category
        /// Output is sent to a daily log file.
        /// Also outputs to the DebugWriter (Visual Studio Debugger)
        /// Default log level is LogLevel.Normal
        /// </summary>
        public static void WriteLine(string category, string message, int logLevel = LogLevel.Normal, [CallerLineNumber] int sourceLineNumber = 0, params object[] args)
        {
            if (HttpContext.Current != null)
            {
                return;
            }

            WriteLine(category, message, false, logLevel, sourceLineNumber, args);
        }

        /// <summary>Writes a line in the category with the values it is about.</summary>
        public static void WriteLine(string category, string message, object parameterValue, params object[] parameterValues)
        {
            var values = new List<object> { parameterValue };
            if (parameterValues != null) values.AddRange(parameterValues);
            WriteLine(category, message, LogLevel.Normal, 0, values.ToArray());
        }

        /// <summary>
        /// Writes a line and exception data using the <see cref="WriterCategories.Error"/> category
        /// Output is sent to a daily log file.
        /// Also outputs to the DebugWriter (Visual Studio Debugger)
        /// Default log level is LogLevel.Normal
        /// </summary>
        public static void WriteLine(string message, Exception ex, [CallerFilePath] string sourceFilePath = "", [CallerLineNumber] int sourceLineNumber = 0, params object[] parameterValues)
        {
            if (HttpContext.Current != null) return;

            // Counted here once; the inner-exception overload called below counts again for the
            // innermost exception.
            JallavikWinServicePerfCounters.Default.IncrementExceptionsGenerated(); // Only increment perf counter once (we only call this function once per exception that is encountered).

            if (ex != null)
            {
                WriteLine(WriterCategories.Error, message + ". Exception Details: " + ex.ToString() + "\r\n File: " + sourceFilePath, true, LogLevel.Normal, sourceLineNumber, parameterValues);
            }
            else
            {
                WriteLine(WriterCategories.Error, message + "\r\n File: " + sourceFilePath, true, LogLevel.Normal, sourceLineNumber, parameterValues);
            }

            // If there are inner exceptions, continue to recursively write them out
            if (ex != null && ex.InnerException != null)
            {
                WriteLine(ex.InnerException, sourceFilePath, sourceLineNumber, parameterValues);
            }
        }

        /// <summary>
        /// Writes a line and the data of all exceptions contained within an AggregateException using the <see cref="WriterCategories.Error"/> category
        /// See <see cref="WriteLine(string, Exception, string, int, object[])"/> for more details
        /// </summary>
        public static void WriteLine(AggregateException ex, [CallerFilePath] string sourceFilePath = "", [CallerLineNumber] int sourceLineNumber = 0, params object[] parameterValues)
        {
            // Flatten merges nested AggregateExceptions so every leaf exception is written
            // separately.
            var flattenedEx = ex.Flatten();
            if (flattenedEx.InnerExceptions == null)
            {
                WriteLine(flattenedEx, sourceFilePath, sourceLineNumber, parameterValues);
                return;
            }

            for (int ixException = 0; ixException < flattenedEx.InnerExceptions.Count; ixException++)
            {
                WriteLine(flattenedEx.InnerExceptions[ixException], sourceFilePath, sourceLineNumber, parameterValues);
            }
        }

        /// <summary>
        /// Writes a line and the data of all exceptions contained within a list using the <see cref="WriterCategories.Error"/> category
        /// See <see cref="WriteLine(string, Exception, string, int, object[])"/> for more details
        /// </summary>
        public static void WriteLine(List<Exception> exceptions, [CallerFilePath] string sourceFilePath = "", [CallerLineNumber] int sourceLineNumber = 0, params object[] parameterValues)
        {
            if (!Safe.List(exceptions))
            {
                return;
            }

            foreach (var exception in exceptions)
            {
                WriteLine(exception, sourceFilePath, sourceLineNumber, parameterValues);
            }
        }

        /// <summary>Writes a line under all the given categories.</summary>
        public static void WriteLine(string[] categories, string message, int logLevel = LogLevel.Normal)
        {
            WriteLine(WriterCategories.Join(categories), message, logLevel);
        }

        /// <summary>
        /// Writes out exception data like <see cref="WriteLine(Exception, string, int, object[])"/>,
        /// with the values the caller was working on (callers name them args).
        /// </summary>
        public static void WriteLine(Exception ex, params object[] args)
        {
            WriteLine(ex, string.Empty, 0, args);
        }

        /// <summary>
        /// Writes out exception data to the log/debug/console outputs under the <see cref="WriterCategories.Error"/> category
        /// Also sends an e-mail notification
        /// See <see cref="WriteLine(string, Exception, string, int, object[])"/> for more details
        /// </summary>
        public static void WriteLine(Exception ex, [CallerFilePath] string sourceFilePath = "", [CallerLineNumber] int sourceLineNumber = 0, params object[] parameterValues)
        {
            // Recurses to the innermost exception, so only that one is logged, counted and mailed;
            // outer exception text is dropped.
            if (HttpContext.Current != null) return;
            
            if (ex.InnerException != null)
            {
                WriteLine(ex.InnerException, sourceFilePath, sourceLineNumber, parameterValues);
                return;
            }

            JallavikWinServicePerfCounters.Default.IncrementExceptionsGenerated(); // Only increment perf counter once (we only call this function once per exception that is encountered).

            var logContent = new StringBuilder();
            logContent.Append("**********************************************************\r\n");
            logContent.Append("EXCEPTION WAS RAISED:\r\n");
            logContent.Append(ex.ToString() + "\r\n");
            logContent.Append("File: " + sourceFilePath + "\r\n");
            logContent.Append("**********************************************************");
            WriteLine(WriterCategories.Error, logContent.ToString(), true, LogLevel.Normal, sourceLineNumber, parameterValues);

            string exceptionMessage = WriterFormatter.FormatMessage(
                    "Exception was raised: " + ex.ToString() + "\r\n File: " + sourceFilePath, true,
                    WriterCategories.Error, sourceLineNumber,
                    parameterValues);
            // send email notification
            SmtpClientHelper.SendAsync(exceptionMessage, ex);
        }
    }
}
