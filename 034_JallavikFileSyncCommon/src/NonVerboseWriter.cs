/*
 * Throttles log output: an instance writes at most one message per interval and drops, rather than
 * queues, any message that arrives sooner. Each instance keeps its own last-write time, and the
 * writer type sends accepted messages to DebugWriter or ConsoleWriter.
 */
using System;
using System.Web;

namespace Jallavik.FileSync.Common
{
    public class NonVerboseWriter
    {
        #region members

        private WriterType _writerType;
        /// <summary>
        /// Minutes; this stays 5 when the constructor gets zero or a negative value.
        /// </summary>
        private int _displayInterval = 5;
        /// <summary>
        /// MinValue marks that nothing has been written yet, so the first message always passes.
        /// </summary>
        DateTime _lastTimeMessageShown = DateTime.MinValue;

        #endregion members

        #region methods

        private NonVerboseWriter(int displayInterval, WriterType type)
        {
            if (displayInterval > 0)
            {
                _displayInterval = displayInterval;
            }
            _writerType = type;
        }

        public static NonVerboseWriter GetNewInstance(int displayIntervalMinutes, WriterType type = WriterType.Debug)
        {
            return new NonVerboseWriter(displayIntervalMinutes, type);
        }

        /// <summary>A debug writer, at the default interval, for the messages of a step that repeats while it lasts.</summary>
        public static NonVerboseWriter GetNewInstance(PerformingStep step)
        {
            return new NonVerboseWriter(0, WriterType.Debug);
        }

        public void WriteLine(string message, int level = 2)
        {
            // Nothing is written while code runs inside an HTTP request.
            if (HttpContext.Current != null)
            {
                return;
            }
            WriteLine("info", message, level);
        }

        public void WriteLine(string category, string message, int level = 2)
        {
            if (HttpContext.Current != null)
            {
                return;
            }
            try
            {
                // The gap must exceed the interval: with 5 minutes, a message 5.5 minutes after
                // the last one is written, while one at 4 minutes is dropped.
                if (_lastTimeMessageShown == DateTime.MinValue || (_lastTimeMessageShown != DateTime.MinValue && (DateTime.UtcNow - _lastTimeMessageShown).TotalMinutes > _displayInterval))
                {
                    try
                    {
                        if (_writerType == WriterType.Debug)
                        {
                            DebugWriter.WriteLine(category, message, level);
                        }
                        else if (_writerType == WriterType.Console)
                        {
                            ConsoleWriter.WriteLine(category, message, level);
                        }
                    }
                    finally
                    {
                        // This is set in finally, so a writer that throws still starts a new quiet
                        // period.
                        _lastTimeMessageShown = DateTime.UtcNow;
                    }
                }
            }
            catch (Exception ex)
            {
                // Failures go to the Windows event log instead of being rethrown.
                System.Diagnostics.EventLog.WriteEntry("EWS", ex.ToString());
            }
        }
        #endregion methods
    }
}
