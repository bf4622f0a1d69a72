/*
 * Adds integer Width and Height to the IMediaData fields.
 */
namespace Jallavik.Cms
{
    public interface IMediaThumbnailData : IMediaData
    {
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
