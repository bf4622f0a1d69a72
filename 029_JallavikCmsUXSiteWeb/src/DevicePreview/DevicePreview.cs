namespace Jallavik.Cms.UX.Site
{
    /// <summary>
    /// A device that a page can be previewed in: the device frame's size and picture, and the
    /// screen inside it. Sizes are CSS pixel strings ("358px"); the offsets place the screen in
    /// the frame.
    /// </summary>
    public class DevicePreview
    {
        public string BrandName { get; set; }

        public string Model { get; set; }

        public string DeviceWidth { get; set; }

        public string DeviceHeight { get; set; }

        public string ScreenWidth { get; set; }

        public string ScreenHeight { get; set; }

        public string OffsetWidth { get; set; }

        public string OffsetHeight { get; set; }

        /// <summary>
        /// Whether the device can also be turned on its side.
        /// </summary>
        public bool HasLandscape { get; set; }

        public string ImageUrl { get; set; }

        public string ThumbnailUrl { get; set; }
    }
}
