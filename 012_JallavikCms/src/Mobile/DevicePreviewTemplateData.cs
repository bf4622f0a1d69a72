namespace Jallavik.Cms.Mobile
{
    /// <summary>
    /// Represents a breakpoint's supported templates.
    /// </summary>
    public class DevicePreviewTemplateData
    {
        /// <summary>
        /// Gets or sets the brand.
        /// </summary>
        /// <value>The brand.</value>
        public string Brand { get; set; }

		/// <summary>
		/// Gets or sets a value indicating whether to show this preview.
		/// </summary>
		/// <value><c>true</c> if this preview is enabled; otherwise, <c>false</c>.</value>
		public bool EnabledPreview { get; set; }

		/// <summary>
		/// Gets or sets a value indicating whether this instance has a landscape alternative.
		/// </summary>
		/// <value><c>true</c> if this instance has landscape; otherwise, <c>false</c>.</value>
		public bool HasLandscape { get; set; }

        /// <summary>
        /// Gets or sets the height.
        /// </summary>
        /// <value>The height.</value>
        public int Height { get; set; }

        /// <summary>
        /// Gets or sets the identifier.
        /// </summary>
        /// <value>The identifier.</value>
        public long Id { get; set; }

        /// <summary>
        /// Gets or sets the image path.
        /// </summary>
        /// <value>The image path.</value>
        public string ImagePath { get; set; }

		/// <summary>
		/// Gets or sets the model.
		/// </summary>
		/// <value>The model.</value>
		public string Model { get; set; }

        /// <summary>
        /// Gets or sets the operating system.
        /// </summary>
        /// <value>The operating system.</value>
        public string Os { get; set; }

        /// <summary>
        /// Gets or sets the thumbnail path.
        /// </summary>
        /// <value>The thumbnail path.</value>
        public string ThumbnailPath { get; set; }

		/// <summary>
		/// Gets or sets the user agent.
		/// </summary>
		/// <value>The user agent.</value>
		public string UserAgent { get; set; }

        /// <summary>
        /// Gets or sets the viewport height.
        /// </summary>
        /// <value>The viewport height.</value>
        public int ViewportHeight { get; set; }

        /// <summary>
        /// Gets or sets the width of the viewport.
        /// </summary>
        /// <value>The width of the viewport.</value>
        public int ViewportWidth { get; set; }

        /// <summary>
        /// Gets or sets the viewport offset x.
        /// </summary>
        /// <value>The viewport offset x.</value>
        public int ViewportOffsetX { get; set; }

        /// <summary>
        /// Gets or sets the viewport offset y.
        /// </summary>
        /// <value>The viewport offset y.</value>
        public int ViewportOffsetY { get; set; }

        /// <summary>
        /// Gets or sets the width.
        /// </summary>
        /// <value>The width.</value>
        public int Width { get; set; }
    }
}
