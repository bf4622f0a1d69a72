/*
 * A plain property bag for one dashboard query result: IQueryService.Query gives these,
 * QueryResponse carries a page of them, and each one lists its actions in MenuItems.
 */
using System.Collections.Generic;
using Jallavik.Cms.UX.Dashboard.Models;

namespace Jallavik.Cms.UX.Dashboard
{
    /// <summary>
    /// One content item found by a dashboard query, with the menu of actions on it.
    /// </summary>
    public class QueryResult
    {
        /// <summary>
        /// A 64-bit content id, unlike FolderId, which is kept as text.
        /// </summary>
        public long Id { get; set; }

        public string Title { get; set; }

        public string Summary { get; set; }

        public string Status { get; set; }

        public string Template { get; set; }

        public string Link { get; set; }

        /// <summary>
        /// The language is a number here, while the language filters on offer carry it as text.
        /// </summary>
        public int Language { get; set; }

        public string Type { get; set; }

        public string Subtype { get; set; }

        /// <summary>
        /// The dates are text in whatever form the producer writes them, so they are not parsed
        /// here.
        /// </summary>
        public string Created { get; set; }

        public string LastModified { get; set; }

        public string LastEditor { get; set; }

        public string StartDate { get; set; }

        public string EndDate { get; set; }

        public string Size { get; set; }

        /// <summary>
        /// Goes together with ImageSrc and ImageThumbSrc, which only hold a value when it is true.
        /// </summary>
        public bool HasImage { get; set; }

        public string ImageSrc { get; set; }

        public string ImageThumbSrc { get; set; }

        public bool IsPrivate { get; set; }

        public string FolderId { get; set; }

        public string FolderName { get; set; }

        public string FolderPath { get; set; }

        public IEnumerable<string> Taxonomy { get; set; }

        public string SmartFormType { get; set; }

        public IEnumerable<string> Tags { get; set; }

        public string MapAddress { get; set; }

        public string MapDate { get; set; }

        public string MapLatitude { get; set; }

        public string MapLongitude { get; set; }

        /// <summary>
        /// The actions shown for this item, each a title and the script it runs on a click.
        /// </summary>
        public IEnumerable<MenuItem> MenuItems { get; set; }
    }
}
