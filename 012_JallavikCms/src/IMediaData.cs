/*
 * Describes a media item by id, title, alt text, MIME type, file path and name, and an integer
 * Sequence; IMediaThumbnailData extends it with width and height.
 */
namespace Jallavik.Cms
{
    public interface IMediaData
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

        string Alt
        {
            get;
            set;
        }

        string MimeType
        {
            get;
            set;
        }

        int Sequence
        {
            get;
            set;
        }

        string FilePath
        {
            get;
            set;
        }

        string FileName
        {
            get;
            set;
        }
    }
}
