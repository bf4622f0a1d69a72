/*
 * Contract for handling an uploaded file, given the request context, directory, file GUID, file
 * name and an extra parameter.
 */
using System.Web;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo.Widgets
{
    public interface IUploadedFileProcessor
    {
        void ProcessFile(HttpContext context, string directoryPath, string fileGuid, string fileName, string contextParam);
    }
}
