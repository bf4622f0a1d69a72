using System.IO;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo.Widgets
{
    /// <summary>
    /// One file in the sandbox; RawFileNames and OriginalFileNames list its two name fields.
    /// </summary>
    public class UploadedFile
    {
        public string FileName { get; set; }

        public string OriginalFileName { get; set; }

        /// <summary>
        /// Gets or sets the path for the uploaded file.
        /// </summary>
        public string Path { get; set; }
    }
}
