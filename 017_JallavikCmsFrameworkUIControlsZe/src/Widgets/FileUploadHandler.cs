using System;
using System.Configuration;
using System.IO;
using System.Text;
using System.Web;
using System.Web.Compilation;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo.Widgets
{
    /// <summary>
    /// The FileUpload widget's upload (FileUploadBase.HandlerPath): each posted file is saved under a
    /// new id in the upload sandbox (FileUploadSandbox of the appSetting SandboxPath) and handed to
    /// the IUploadedFileProcessor whose type the widget names ("processor"; FileUploadProcessor when
    /// none), with the widget's Path ("path") as its context. The answer is the new ids, one a line;
    /// a post without files is answered 400.
    /// </summary>
    public class FileUploadHandler : IHttpHandler
    {
        public bool IsReusable
        {
            get { return true; }
        }

        internal static string SandboxDirectory
        {
            get { return new FileUploadSandbox(ConfigurationManager.AppSettings["SandboxPath"]).UploadDirectoryPath; }
        }

        public void ProcessRequest(HttpContext context)
        {
            if (context.Request.Files.Count == 0)
            {
                context.Response.StatusCode = 400;
                return;
            }

            string directory = SandboxDirectory;
            IUploadedFileProcessor processor = CreateProcessor(context.Request["processor"]);
            var ids = new StringBuilder();
            for (int i = 0; i < context.Request.Files.Count; i++)
            {
                HttpPostedFile file = context.Request.Files[i];
                string id = Guid.NewGuid().ToString("N");
                file.SaveAs(Path.Combine(directory, id));
                processor.ProcessFile(context, directory, id, Path.GetFileName(file.FileName.Replace('\\', '/')), context.Request["path"]);
                ids.AppendLine(id);
            }
            context.Response.ContentType = "text/plain";
            context.Response.Write(ids.ToString());
        }

        private static IUploadedFileProcessor CreateProcessor(string typeName)
        {
            if (string.IsNullOrEmpty(typeName))
            {
                return new FileUploadProcessor();
            }
            Type type = BuildManager.GetType(typeName, true);
            if (!typeof(IUploadedFileProcessor).IsAssignableFrom(type))
            {
                throw new HttpException(400, typeName + " is no IUploadedFileProcessor.");
            }
            return (IUploadedFileProcessor)Activator.CreateInstance(type);
        }
    }

    /// <summary>
    /// The FileUpload widget's delete (FileUploadBase.DeleteHandlerPath): the file saved under "?id="
    /// in the upload sandbox is deleted; an id that is no upload's is answered 404.
    /// </summary>
    public class DeleteFileUploadHandler : IHttpHandler
    {
        public bool IsReusable
        {
            get { return true; }
        }

        public void ProcessRequest(HttpContext context)
        {
            Guid id;
            string file = Guid.TryParseExact(context.Request["id"] ?? string.Empty, "N", out id)
                ? Path.Combine(FileUploadHandler.SandboxDirectory, id.ToString("N"))
                : null;
            if (file == null || !System.IO.File.Exists(file))
            {
                context.Response.StatusCode = 404;
                return;
            }
            System.IO.File.Delete(file);
        }
    }
}
