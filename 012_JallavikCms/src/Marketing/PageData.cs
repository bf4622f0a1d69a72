namespace Jallavik.Cms.Marketing
{
    using System;

    /// <summary>
    /// Contains information for a personalization page.
    /// </summary>
    [Serializable]
    public class PageData : ICmsDataObject
    {
        /// <summary>
        /// Gets or sets the personalization page unique ID.
        /// </summary>
        public long Id { get; set; }

        /// <summary>
        /// Gets or sets whether the personalization page is deliverable.
        /// </summary>
        public bool Enabled { get; set; }

        /// <summary>
        /// Gets or sets name of the personalization page.
        /// </summary>
        public string Name { get; set; }

        /// <summary>
        /// Gets or sets the path associated with this personalization page.
        /// </summary>
        public string Path { get; set; }

        /// <summary>
        /// Gets or sets the start date of delivery for this personalization page.
        /// </summary>
        public DateTime? StartDate { get; set; }

        /// <summary>
        /// Gets or sets the end date of delivery for this personalization page.
        /// </summary>
        public DateTime? EndDate { get; set; }

        /// <summary>
        /// Gets or sets the type of personalization page.
        /// </summary>
        public PageType Type { get; set; }
    }
}
