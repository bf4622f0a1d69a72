/*
 * Pairs an object id with a settable list of ImageMediaData images.
 */
using System.Collections.Generic;

namespace Jallavik.Cms
{
    public interface IMediaGallery
    {
        long ObjectId
        {
            get;
            set;
        }

        List<ImageMediaData> Images
        {
            get;
            set;
        }
    }
}
