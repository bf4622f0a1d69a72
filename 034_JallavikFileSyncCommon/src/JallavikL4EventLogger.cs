using System;
using System.Diagnostics;
using System.Web;
using System.Xml;
using System.Xml.Serialization;
using Jallavik.WindowsServices.Common;
using System.Threading;

namespace Jallavik.FileSync.Common
{
    public class JallavikL4EventLogger
    {
        private static EventLog _jallavikWinServiceLogger;

        /// <summary>
        /// Creating an event source needs administrative rights; if it throws here the type
        /// initializer fails and every later use of this class throws TypeInitializationException.
        /// </summary>
        static JallavikL4EventLogger()
        {
            // Create the source, if it does not already exist.
            if (!EventLog.SourceExists("JallavikWindowsService4"))
            {
                EventLog.CreateEventSource("JallavikWindowsService4", "JallavikL4");
            }

            // Create an EventLog instance and assign its source.
            _jallavikWinServiceLogger = new EventLog();
            _jallavikWinServiceLogger.Log = "JallavikL4";
            _jallavikWinServiceLogger.Source = "JallavikWindowsService4";
        }

        /// <summary>
        /// Writes methods to EKTRONL4 Event Viewer
        /// </summary>
        /// <param name="message">Message to write</param>
        /// <param name="type">Type of message being written</param>
        public static void Write(string message, EventLogEntryType type)
        {
			// Event-log failures are swallowed so logging never breaks the caller.
			try
			{
			    if (Logger != null)
				{
					Logger.WriteEntry(message, type);
				}
			}
			catch
			{
			}
        }

        /// <summary>
        /// Writes methods to EKTRONL4 Event Viewer
        /// </summary>
        /// <param name="message">Message to write</param>
        /// <param name="type">Type of message being written</param>
        /// <param name="parameter">XML Serializable input value</param>
        public static void Write(string message, EventLogEntryType type, object parameter)
        {
            try
            {
                // This overload writes only when the ESync start and stop setting is on; the
                // parameter is XML-serialized with the thread id.
                if (Logger != null && CommonConfig.LogESyncStartAndStopInJallavikL4EventLog())
                {
                    if (parameter != null)
                    {
                        // serialize to Xml
                        Logger.WriteEntry(String.Format("{0}\r\n\r\nThread Id:{1}\r\nParameter:\r\n{2}", message, Thread.CurrentThread.ManagedThreadId,
                                                        ObjectSerializer.SerializeToXml(parameter)), type);
                    }
                    else
                    {
                        Logger.WriteEntry(String.Format("{0}\r\n\r\nThread Id:{1}\r\nParameter:NULL", message, Thread.CurrentThread.ManagedThreadId), type);
                    }
                }
            }
            catch
            {
            }
        }

        /// <summary>
        /// Gets an instance of the Jallavik Windows Service EventLog
        /// </summary>
        public static EventLog Logger { get { return _jallavikWinServiceLogger; } }
    }
}
