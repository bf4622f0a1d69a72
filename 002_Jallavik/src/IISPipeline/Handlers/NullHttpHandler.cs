/*
 * Implements IHttpHandler with members that throw a plain Exception whenever IsReusable is read or
 * ProcessRequest is called.
 */
using System;
using System.Web;

namespace Jallavik.IISPipeline.Handlers
{
    public class NullHttpHandler : IHttpHandler
    {
        #region IHttpHandler Members

        public bool IsReusable
        {
            get { throw new Exception("The method or operation is not implemented."); }
        }

        public void ProcessRequest(HttpContext context)
        {
            throw new Exception("The method or operation is not implemented.");
        }

        #endregion
    }
}
