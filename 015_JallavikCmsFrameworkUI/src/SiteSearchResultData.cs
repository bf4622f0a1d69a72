/*
 * One site search hit as handed to views. It carries descriptive text, its location as file name,
 * path and URL, a date, a type and a size. It also holds ids for the item, language and site, a
 * rank, and a SimilarityVector of the kind Search(SimilarityVector) accepts.
 */
using System;

namespace Jallavik.Cms.Framework.UI
{
    [Serializable]
	public class SiteSearchResultData
    {
        public string Title { get; set; }
        public string Author { get; set; }

        public string FileName { get; set; }
        public string Path { get; set; }
        public string Url { get; set; }
        public string Summary { get; set; }
        public DateTime Date { get; set; }
        public SiteSearchResultType Type { get; set; }

        public long Size { get; set; }
        public SimilarityVector SimilarityVector { get; set; }
        public long Id { get; set; }
        public int LanguageId { get; set; }
        public long SiteId { get; set; }
        public long Rank { get; set; }
    }
}
