/*
 * Describes a thumbnail setting by id, title, MIME type, file name format, width and height; it
 * does not extend IMediaData, so it has no file path.
 */
namespace Jallavik.Cms
{
    public interface IMediaThumbnailDefault
    {
        long Id
        {
            get;
            set;
        }

        string Title
        {
            get;
            set;
        }

        string MimeType
        {
            get;
            set;
        }

        string FileNameFormat
        {
            get;
            set;
        }

        int Width
        {
            get;
            set;
        }

        int Height
        {
            get;
            set;
        }
    }
}
