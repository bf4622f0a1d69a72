using Jallavik.Cms;
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Text;

namespace Jallavik.Cms.BusinessObjects.Core.Menu
{
    /// <summary>
    /// A simple class to collect menu state handling debug and add to a buffer, then write the event log as a single unit for readability.
    /// </summary>
    class MenuTracing
    {
        /// <summary>
        /// Initializes a new instance of the MenuTracing class.
        /// </summary>
        /// <param name="startLine">first line of collection of messages for debugging.</param>
        public MenuTracing(string startLine)
        {
            this._StartLine = startLine;
            this._Lines.Add(startLine);
        }

        /// <summary>
        /// Enables or disables collection of messages and writing to the event log (turnable on/off at runtime at any time).
        /// </summary>
        public bool Enabled
        {
            get { return this._enabled; }
            set { this._enabled = value; }
        }
        private bool _enabled = true;

        /// <summary>
        /// Adds an informational line to the event log.
        /// </summary>
        /// <param name="line">informational single line of text. </param>
        public void AddLine(string line)
        {
            if (Enabled)
            {
                _Lines.Add(line);
            }
        }

        /// <summary>
        /// Sets the type of event to log.
        /// </summary>
        public EventLogEntryType EventType
        {
            get { return this._logEntryType; }
            set { this._logEntryType = value; }
        }
        private EventLogEntryType _logEntryType = EventLogEntryType.Information;

        /// <summary>
        /// Adds an informational line to the event log.
        /// </summary>
        /// <param name="line">informational single line of text. </param>
        public void AddInfo(string line)
        {
            AddLine(line);
        }

        /// <summary>
        /// Adds a warning line to the event log.
        /// </summary>
        /// <param name="line">warning single line of text. </param>
        public void AddWarning(string line)
        {
            if (EventType > EventLogEntryType.Warning)
            {
                EventType = EventLogEntryType.Warning;
            }
            AddLine(line);
        }

        /// <summary>
        /// Adds an error line to the event log.
        /// </summary>
        /// <param name="line">error single line of text. </param>
        public void AddError(string line)
        {
            if (EventType > EventLogEntryType.Error)
            {
                EventType = EventLogEntryType.Error;
            }
            AddLine(line);
        }

        /// <summary>
        /// Returns all of the messages that have been collected in the order they were entered.
        /// </summary>
        /// <returns>Collected event log messages.</returns>
        public List<string> GetLines()
        {
            return this._Lines;
        }

        private string _StartLine = String.Empty;
        private List<string> _Lines = new List<string>();

        /// <summary>
        /// Writes all of the event log messages that have been collected to the event log.
        /// </summary>
        public void WriteToEventLog()
        {
            if (!Enabled)
            {
                return;
            }

            StringBuilder eventLogMsg = new StringBuilder();
            foreach (string line in this._Lines)
            {
                eventLogMsg.AppendLine(line);
            }
            EkException.WriteToEventLog(eventLogMsg.ToString(), _logEntryType);
        }
    }
}
