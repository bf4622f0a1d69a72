/*
 * Exposes the current ASP.NET response through the server's response interface. Every property
 * reads or writes HttpContext.Current.Response directly, so the class holds no state of its own
 * and needs a live request context.
 */
namespace Jallavik.ASM.BrameRia
{
    using System;
    using System.IO;
    using System.Text;
    using System.Web;

    using Jallavik.ASM.EkDavProtocol.Server;

    public class EkDavResponse : IEkDavResponse
    {
        public Int32 StatusCode { get { return HttpContext.Current.Response.StatusCode; } set { HttpContext.Current.Response.StatusCode = value; } }
        public String StatusDescription { get { return HttpContext.Current.Response.StatusDescription; } set { HttpContext.Current.Response.StatusDescription = value; } }
        public Encoding ContentEncoding { get { return HttpContext.Current.Response.ContentEncoding; } set { HttpContext.Current.Response.ContentEncoding = value; } }
        public String ContentType { get { return HttpContext.Current.Response.ContentType; } set { HttpContext.Current.Response.ContentType = value; } }
        /// <summary>
        /// Length can only be set, and each set adds a Content-Length header through AppendHeader.
        /// </summary>
        public Int64 ContentLength { set { HttpContext.Current.Response.AppendHeader("Content-Length", value.ToString()); } }

        public void AddHeader(String name, String value)
        {
            HttpContext.Current.Response.AppendHeader(name, value);
        }

        public Stream OutputStream { get { return HttpContext.Current.Response.OutputStream; } }
        public void Clear() { } // Intentionally empty: the response output stream must not be cleared

    }
}
