using System.Web;

namespace Jallavik.IISPipeline.Handlers
{
    /// <summary>
    /// http handler to return a "Forbidden" when a requested page is on the DO_NOT_SERVE list
    /// </summary>
    public class EkHttpForbiddenHandler : IHttpHandler
    {
        /// <summary>
        /// The 403 is thrown as an exception, not set as a status, so later pipeline stages cannot
        /// overwrite it.
        /// </summary>
        public void ProcessRequest(HttpContext context)
        {
            // we can't just set the status code, the rest of the Jallavik pipeline will overwrite it.
            throw new HttpException(403, "Forbidden");
        }

        /// <summary>
        /// The handler holds no state, so one instance can serve every request.
        /// </summary>
        public bool IsReusable
        {
            get { return true; }
        }
    }
}
