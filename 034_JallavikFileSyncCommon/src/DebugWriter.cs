/*
 * Routes debug text to two sinks: handlers of two static events, and ServiceLogWriter, with each
 * write tagged by a category and a numeric log level. Most WriteLine and MarkMethod overloads end
 * in the WriteLine that takes category, message, addCallStack and level. That method formats the
 * text with WriterFormatter, including the caller's line number captured through CallerLineNumber.
 * It then raises DebugLineGeneratedEvent and passes the result to ServiceLogWriter. Write takes a
 * parallel path for status codes through DebugGeneratedEvent. The formatting path and parameter
 * saving do nothing while an ASP.NET request context is current.
 */
using System;
using System.Collections.Generic;

namespace Jallavik.FileSync.Common
{
    public static class DebugWriter
    {
        /// <summary>Log categories, as named by the load balancer code.</summary>
        public static class LineType
        {
            public const string LOADBALANCE = WriterCategories.LoadBalancer;
        }

        /// <summary>Categories and levels, as named by the load balancing queue.</summary>
        public const string LOADBAL = WriterCategories.LoadBalancer;
        public const string WARNING = WriterCategories.Warning;
        public const int INFO = LogLevel.Normal;
        public const int DEVELOPER = LogLevel.Extreme;

        /// <summary>Marks the entry into the calling method when the given level is logged.</summary>
        public static void MarkMethodEntryIfAllowed(string category, int logLevel)
        {
            // Only the level is checked here. The forwarded call resolves to the MarkMethodEntry
            // with optional parameters, so the line number recorded is the one in this method, not
            // in its caller.
            if (LogLevel.Allowed(logLevel))
            {
                MarkMethodEntry(category, logLevel);
            }
        }

        #region Event Generators

        /// <summary>
        /// Raised with each formatted or unformatted debug line before it goes to ServiceLogWriter.
        /// </summary>
        public static event Action<string> DebugLineGeneratedEvent;

        public static event Action<string> DebugGeneratedEvent;
       
        private static void RaiseDebugLineGeneratedEvent(string line)
        {
            if (DebugLineGeneratedEvent != null)
            {
                // A handler that throws is caught and printed to the console, so the caller's log
                // write still goes ahead.
                try
                {
                    DebugLineGeneratedEvent(line);
                }
                catch (System.Exception ex)
                {
                    Console.WriteLine(ex.ToString());
                }
            }
        }

        private static void RaiseDebugGeneratedEvent(string statusCode)
        {
            if (DebugGeneratedEvent != null)
            {
                try
                {
                    DebugGeneratedEvent(statusCode);
                }
                catch (System.Exception ex)
                {
                    Console.WriteLine(ex.ToString());
                }
            }
        }

        #endregion

        #region Debug writing

        /// <summary>
        /// Always asks for the call stack. This overload logs under "info" with default level 2,
        /// while the category overload below defaults to level 1.
        /// </summary>
        private static void WriteLineWithCallStack(string message, int logLevel = 2)
        {
            if (System.Web.HttpContext.Current != null) return;

            WriteLine("info", message, true, logLevel);
        }

        private static void WriteLineWithCallStack(string category, string message, int logLevel = 1)
        {
            if (System.Web.HttpContext.Current != null) return;

            WriteLine(category, message, true, logLevel);
        }

        /// <summary>
        /// DebugGeneratedEvent fires first, then ServiceLogWriter gets the code under "info" with
        /// false as its third argument, where the formatting paths pass true. There is no HTTP
        /// context check here.
        /// </summary>
        public static void Write(string statusCode, int logLevel = 2)
        {
            try
            {
                RaiseDebugGeneratedEvent(statusCode);

                ServiceLogWriter.WriteToLog("info", statusCode, false, logLevel);
            }
            catch (System.Exception ex)
            {
                Console.WriteLine(ex.ToString());
            }
        }

        /// <summary>
        /// Skips WriterFormatter, so no line number or call stack is added; the raw message goes to
        /// the line event and to ServiceLogWriter under "Debug".
        /// </summary>
        public static void WriteUnformattedLine(string category, string message, int logLevel = 1)
        {
            try
            {
                RaiseDebugLineGeneratedEvent(message);

                ServiceLogWriter.WriteToLog("Debug", message, true, logLevel);
            }
            catch (System.Exception ex)
            {
                Console.WriteLine(ex.ToString());
            }
        }

        /// <summary>
        /// Every formatting overload reaches this method. The text is formatted once, so event
        /// handlers and the log see the same string. The compiler fills sourceLineNumber only when
        /// a caller omits it, so overloads that forward their own value keep the original caller's
        /// line.
        /// </summary>
        public static void WriteLine(string category, string message, bool addCallStack, int logLevel = 1, [System.Runtime.CompilerServices.CallerLineNumber] int sourceLineNumber = 0, object[] parameterValues = null)
        {
            // HttpContext.Current is set only while an ASP.NET request is handled; in that case
            // the line is dropped.
            if (System.Web.HttpContext.Current != null) return;

            try
            {          
                var formattedMessage = WriterFormatter.FormatMessage(message, addCallStack, category, sourceLineNumber, parameterValues);

                RaiseDebugLineGeneratedEvent(formattedMessage);

                ServiceLogWriter.WriteToLog("Debug", formattedMessage, true, logLevel);
            }
            catch (System.Exception ex)
            {
                // Failures here go to the Windows event log rather than the console, unlike the
                // other catch blocks in this class.
                System.Diagnostics.EventLog.WriteEntry("EWS", ex.ToString() );
            }
        }

        public static void WriteLine(string message, int logLevel = 1, [System.Runtime.CompilerServices.CallerLineNumber] int sourceLineNumber = 0, params object[] parameterValues)
        {
            if (System.Web.HttpContext.Current != null) return;
            // With arguments string, string and ints, this resolves to the category overload
            // further down, which calls the main WriteLine with addCallStack false.
            // WriteLine("done", 2) therefore logs "done" under "info" at level 2.
            WriteLine("info", message, logLevel, sourceLineNumber, parameterValues);
        }

        /// <summary>Writes a line under all the given categories.</summary>
        public static void WriteLine(string[] categories, string message, int logLevel = 1)
        {
            WriteLine(WriterCategories.Join(categories), message, logLevel);
        }

        /// <summary>Marks the entry into the calling method under the information category.</summary>
        public static void MarkMethodEntry()
        {
            MarkMethodEntry(WriterCategories.Information);
        }

        /// <summary>Marks the completion of the calling method under the information category.</summary>
        public static void MarkMethodCompletion()
        {
            MarkMethodCompletion(WriterCategories.Information);
        }

        /// <summary>Marks the entry into the calling method with one value of it (its arguments, or what to show).</summary>
        public static void MarkMethodEntry(string category, object parameterValue, [System.Runtime.CompilerServices.CallerLineNumber] int sourceLineNumber = 0)
        {
            // The single value is wrapped in a one-element params array, at level 1 with no call
            // stack.
            MarkMethodEntry(category, 1, false, sourceLineNumber, parameterValue);
        }

        /// <summary>Marks the completion of the calling method with one value of it.</summary>
        public static void MarkMethodCompletion(string category, object parameterValue, [System.Runtime.CompilerServices.CallerLineNumber] int sourceLineNumber = 0)
        {
            MarkMethodCompletion(category, 1, false, sourceLineNumber, parameterValue);
        }

        /// <summary>Marks the entry into the calling method with the values it was called with.</summary>
        public static void MarkMethodEntry(string category, bool addCallStack, params object[] parameterValues)
        {
            // Line number 0 is forwarded instead of a caller's line.
            MarkMethodEntry(category, 1, addCallStack, 0, parameterValues);
        }

        /// <summary>Marks the entry into the calling method at the given level, with the values it was called with.</summary>
        public static void MarkMethodEntry(string category, int logLevel, bool addCallStack, params object[] parameterValues)
        {
            MarkMethodEntry(category, logLevel, addCallStack, 0, parameterValues);
        }

        /// <summary>
        /// Entry and completion marks differ only in the fixed message, "Entered" or "Completed".
        /// Both go through the main WriteLine, so WriterFormatter formats the values.
        /// </summary>
        public static void MarkMethodEntry(string category, int logLevel = 1, bool addCallStack = false, [System.Runtime.CompilerServices.CallerLineNumber] int sourceLineNumber = 0, params object[] parameterValues)
        {
            WriteLine(category, "Entered", addCallStack, logLevel, sourceLineNumber, parameterValues);
        }

        public static void MarkMethodCompletion(string category, int logLevel = 1, bool addCallStack = false, [System.Runtime.CompilerServices.CallerLineNumber] int sourceLineNumber = 0, params object[] parameterValues)
        {
            WriteLine(category, "Completed", addCallStack, logLevel, sourceLineNumber, parameterValues);
        }

        public static void WriteLine(string category, string message, int logLevel = 1, [System.Runtime.CompilerServices.CallerLineNumber] int sourceLineNumber = 0, params object[] parameterValues)
        {
            if (System.Web.HttpContext.Current != null) return;
            WriteLine(category, message, false, logLevel, sourceLineNumber, parameterValues);
        }
        #endregion Debug writing

        #region Debug Serialization

        /// <summary>
        /// Returns null inside an ASP.NET request or when CommonConfig turns the feature off. Any
        /// exception from deleting or serializing is swallowed, so a returned name does not prove
        /// that a file was written. The name returned has no folder part, while the XML goes under
        /// LogFolderName.
        /// </summary>
        public static string SaveParameterState<T>(string fileNamePrefix, T parameter) where T : class, new()
        {
            if (System.Web.HttpContext.Current != null) return null;
            if (!CommonConfig.SerializeParametersToXmlFiles()) return null;

            // The name is built from the prefix, the UTC date as MM.dd.yyyy, and the culture's
            // long time with colons and spaces turned into dots. For example, prefix "Job" at a
            // time shown as "2:05:09 PM" ends in "_2.05.09.PM.xml". Calls within the same second
            // give the same name.
            var fileName = fileNamePrefix + "." + DateTime.UtcNow.ToString("MM.dd.yyyy") + "_" + DateTime.UtcNow.ToLongTimeString().Replace(":", ".").Replace(" ", ".") + ".xml";

            try
            {

                if (System.IO.File.Exists(fileName))
                {
                    System.IO.File.Delete(fileName);
                }

                ObjectSerializer.SerializeToXmlFile(SimpleFileLogger.LogFolderName + fileName, parameter);
            }
            catch
            {
            }

            return fileName;
        }       

        /// <summary>
        /// Nothing is logged unless level 2 is allowed. Each delegate's Method.Name is joined by ",
        /// ", so Load and Save actions with methodName "Sync" give "Executing Sync for: Load,
        /// Save". A null list throws, because no try block surrounds the loop.
        /// </summary>
        public static void LogExecutingMethodNames(string methodName, List<Action> actions)
        {
            if (!LogLevel.Allowed(2)) return;

            var valueBuilder = new System.Text.StringBuilder();

            for (int i = 0; i < actions.Count; i++)
            {
                if (i == 0)
                {
                    valueBuilder.Append(actions[i].Method.Name);
                }
                else
                {
                    valueBuilder.Append(", " + actions[i].Method.Name);
                }
            }

            WriteLine("info", $"Executing {methodName} for: {valueBuilder}", 2);
        }

        #endregion Debug Serialization
    }
}
