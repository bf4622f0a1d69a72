/*
 * Declares one contract for resizing an image file into a stream.
 */
namespace Jallavik.Cms.Mobile
{
    public interface IResizeProvider
    {
        /// <summary>
        /// The source is passed as a string path, and the output is written to the caller's stream.
        /// </summary>
        void ResizeImage(string FileToProcess, System.IO.Stream dest_image, int MaxWidth, int MaxHeight);
    }
}
