/*
 * Plain serializable record holding a query, its suggestion, priority, tags, language identifier
 * and timestamp, with no behavior.
 */
using System;
using System.Collections.Generic;

namespace Jallavik.Cms.Search
{
    [Serializable]
    public class RelatedQuery
    {
        public string Id { get; set; }

        public int Priority { get; set; }

        public string Query { get; set; }

        public string Suggestion { get; set; }

        /// <summary>
        /// Not initialized here, so it stays null until a caller assigns a list.
        /// </summary>
        public List<string> Tags { get; set; }

        public int LanguageId { get; set; }

        public DateTime Timestamp { get; set; }
    }
}
