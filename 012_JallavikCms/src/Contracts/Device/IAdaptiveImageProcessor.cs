namespace Jallavik.Cms.Contracts.Device
{
    using System.Linq;
    using System.Web;

    /// <summary>
    /// The Adaptive Image Processor retrieves the images from Web Config 
    /// and reads the images contained in it.
    /// </summary>
    public interface IAdaptiveImageProcessor
    {
        /// <summary>
        /// Clears both the volatile and persistent cache.
        /// </summary>
        /// <param name="imageFile">The image file.</param>
        void ClearCache(string imageFile);

        /// <summary>
        /// Clears the persistent cache.
        /// </summary>
        /// <param name="imageFile">The image file.</param>
        void ClearPersistentCache(string imageFile);

        /// <summary>
        /// Clears the volatile cache.
        /// </summary>
        void ClearVolatileCache();

        /// <summary>
        /// Processes the image.
        /// </summary>
        /// <param name="imageFile">The image file.</param>
        void ProcessImage(string imageFile);

        /// <summary>
        /// Reloads the settings.
        /// </summary>
        void ReloadSettings();

        /// <summary>
        /// Tries the write response.
        /// </summary>
        /// <param name="context">HttpContext.</param>
        /// <param name="filePath">File path.</param>
        /// <param name="assetFileName">Name of the asset file.</param>
        /// <returns>True if the response is written; otherwise false.</returns>
        bool TryWriteResponse(HttpContext context, string filePath, string assetFileName);
    }
}
