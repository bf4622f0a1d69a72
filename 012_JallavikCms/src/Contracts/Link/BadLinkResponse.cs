/*
 * Gathers the outcome of a link check run: timing, counts, progress, the bad and excluded links,
 * and debug and exception text. EndTime, the counters, CheckCompleted and LastPageIndex keep their
 * defaults (DateTime.MinValue, 0, false) until a caller sets them.
 */
namespace Jallavik.Cms.Contracts.Link
{
    using System;
    using System.Collections.Generic;

    public class BadLinkResponse
    {
        public BadLinkResponse()
        {
            // StartTime is taken in UTC at construction, so any EndTime compared with it should
            // also be UTC.
            StartTime = System.DateTime.UtcNow;
            // All four lists start empty rather than null, so items can be added right away; their
            // setters can still replace them.
            BadLinks = new List<BadLink>();
            ExcludeLinks = new List<ExcludeLink>();
            DebugInfo = new List<string>();
            Exceptions = new List<string>();
        }

        public DateTime StartTime
        {
            get;
            set;
        }

        public DateTime EndTime
        {
            get;
            set;
        }

        public int TotalObjectChecked
        {
            get;
            set;
        }

        public int TotalLinkChecked
        {
            get;
            set;
        }

        public int TotalLinkBroken
        {
            get;
            set;
        }

        public bool CheckCompleted
        {
            get;
            set;
        }

        public int LastPageIndex
        {
            get;
            set;
        }

        public List<BadLink> BadLinks
        {
            get;
            set;
        }

        public List<ExcludeLink> ExcludeLinks
        {
            get;
            set;
        }

        public List<string> DebugInfo
        {
            get;
            set;
        }

        public List<string> Exceptions
        {
            get;
            set;
        }
    }
}
