using System;
using System.IO;

namespace Jallavik.ASM.BrameRia.AdaptiveImages
{
    public class AdaptedImageData : ImageFileInfo
    {
        public string CachePath { get; set; }

        /// <summary>
        /// Derived from the content, in whole KB rounded down: 1500 bytes gives 1 and 1023 bytes
        /// gives 0. Throws when ImageContent is null.
        /// </summary>
        public override long FileSize
        {
            get
            {
                return this.ImageContent.Length / 1024;
            }
            set
            {
                // The size always follows the content, so setting it is rejected.
                throw new InvalidOperationException("Cannot set size of image file");
            }
        }

        /// <summary>
        /// Gets or sets the image content
        /// </summary>
        public byte[] ImageContent { get; set; }

        /// <summary>
        /// Retrieves a stream of the image content
        /// </summary>
        /// 
        /// <returns>A stream of the image content.</returns>
        public MemoryStream GetImageContentStream()
        {
            // The stream wraps the existing array without copying it, so writing to the stream
            // changes ImageContent.
            return new MemoryStream(this.ImageContent);
        }
    }
}
