/*
 * Nested image data for a video. ImageModel holds a poster and a thumbnail, each with a main src
 * and alternative sources.
 */
#region


#endregion

namespace Jallavik.Cms.Connector.Brightcove
{
    public class SourceModel
    {
        public string src { get; set; }

        /// <summary>
        /// Nullable size, so a source without dimensions stays null rather than zero.
        /// </summary>
        public int? height { get; set; }

        public int? width { get; set; }
    }


    public class ThumbnailModel
    {
        public string asset_id { get; set; }

        public SourceModel[] sources { get; set; }

        public string src { get; set; }
    }


    public class ImageModel
    {
        public ThumbnailModel poster { get; set; }

        public ThumbnailModel thumbnail { get; set; }
    }
}
