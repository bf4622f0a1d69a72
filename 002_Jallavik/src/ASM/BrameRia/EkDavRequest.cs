namespace Jallavik.ASM.BrameRia
{
    using System;
    using System.Collections.Specialized;
    using System.IO;
    using System.Text;
    using System.Web;

    using Jallavik.ASM.EkDavProtocol.Server;

    /// <summary>
    /// This is Request Object <see cref="EkBaseDavRequest"/>.
    /// </summary>
    public class EkDavRequest : EkBaseDavRequest
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="EkDavRequest"/> class.
        /// </summary>
        public EkDavRequest()
            : base()
        {
        }

        #region EkBaseDavRequest Members

        /// <summary>
        /// Url
        /// </summary>
        /// <value></value>
        public override Uri Url
        {
            get
            {
                return HttpContext.Current.Request.Url;
            }
        }

        /// <summary>
        /// Gets the application path.
        /// </summary>
        /// <value>The application path.</value>
        public override string ApplicationPath
        {
            get { return HttpContext.Current.Request.ApplicationPath; }
        }

        /// <summary>
        /// Gets the HTTP method.
        /// </summary>
        /// <value>The HTTP method.</value>
        public override string HttpMethod
        {
            get { return HttpContext.Current.Request.HttpMethod; }
        }

        /// <summary>
        /// Gets the headers.
        /// </summary>
        /// <value>The headers.</value>
        public override NameValueCollection Headers
        {
            get { return HttpContext.Current.Request.Headers; }
        }

        /// <summary>
        /// Gets the type of the content.
        /// </summary>
        /// <value>The type of the content.</value>
        public override string ContentType
        {
            get { return HttpContext.Current.Request.ContentType; }
        }

        /// <summary>
        /// Gets the content encoding.
        /// </summary>
        /// <value>The content encoding.</value>
        public override Encoding ContentEncoding
        {
            get { return HttpContext.Current.Request.ContentEncoding; }
        }

        /// <summary>
        /// Gets the length of the content.
        /// </summary>
        /// <value>The length of the content.</value>
        public override long ContentLength
        {
            get { return HttpContext.Current.Request.ContentLength; }
        }

        /// <summary>
        /// Gets the input stream.
        /// </summary>
        /// <value>The input stream.</value>
        public override Stream InputStream
        {
            get { return HttpContext.Current.Request.InputStream; }
        }

        #endregion
    }
}
