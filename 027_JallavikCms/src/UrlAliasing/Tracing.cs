/*
 * Collects trace lines in order, beginning with the line given to the constructor, and writes them
 * all to the event log as a single Error entry, each line followed by a newline.
 */
using System.Collections.Generic;
using Jallavik.Cms.UrlAliasing;
using Environment = System.Environment;

namespace Jallavik.Cms.UrlAliasing
{
    public class Tracing
    {
        private string _StartLine = string.Empty;
		private List<string> _Lines = new List<string>();

        public Tracing(string startLine)
        {
            _StartLine = startLine;
            _Lines.Add(startLine);
        }

        public void AddLine(string line)
        {
            _Lines.Add(line);
        }

        public List<string> GetLines()
        {
            // Returns the internal list itself, so changes a caller makes to it appear in later
            // writes.
            return _Lines;
        }

        public void WriteToEventLog()
        {
            string fullLine = string.Empty;
            foreach (string s in _Lines)
            {
                fullLine += s + Environment.NewLine;
            }
            EkException.WriteToEventLog(fullLine, System.Diagnostics.EventLogEntryType.Error);
        }
    }
}
