/*
 * Carries an image file name and a size that subclasses can override.
 */
namespace Jallavik.ASM.BrameRia.AdaptiveImages
{
    public class ImageFileInfo
    {
        public string FileName { get; set; }

        public virtual long FileSize { get; set; }
    }
}
