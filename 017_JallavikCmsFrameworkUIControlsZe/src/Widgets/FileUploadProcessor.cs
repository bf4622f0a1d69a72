/*
 * Default upload processor whose virtual ProcessFile does nothing, so subclasses can override it.
 */
using System.Web;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo.Widgets
{
    public class FileUploadProcessor : IUploadedFileProcessor
    {
        public virtual void ProcessFile(HttpContext context, string directoryPath, string fileGuid, string fileName, string contextParam)
        { }
    }
}
