/*
 * Compresses dynamic responses with gzip or deflate when the client says it supports them, by
 * wrapping the response filter after request state is acquired. Static-file and default handlers,
 * requests without a valid context and requests without an Accept-Encoding header are left
 * uncompressed. The EndRequest handler does nothing.
 */
using System;
using System.Text;
using System.IO.Compression;
using System.Web;

using Jallavik.IISPipeline.Handlers;

namespace Jallavik.IISPipeline.Modules
{
    public class HttpCompressionModule : IHttpModule
    {
        void IHttpModule.Dispose() { }

        void IHttpModule.Init(HttpApplication context)
        {
            context.PostAcquireRequestState += new EventHandler(context_PostAcquireRequestState);
            context.EndRequest += new EventHandler(context_EndRequest);
        }

        private void context_EndRequest(object sender, EventArgs e)
        {
            return;
        }

        void context_PostAcquireRequestState(object sender, EventArgs e)
        {
            RegisterCompressFilter();
        }
   
        private void RegisterCompressFilter()
        {

            if ( ! Jallavik.Cms.Common.EkFunctions.IsContextValid() )
            {
                return;
            }

            HttpContext context = HttpContext.Current;

            IHttpHandler handler = context.Handler;
            if ( (handler is StaticFileHandler) || (handler is System.Web.DefaultHttpHandler) )
            {
                return;
            }

            HttpRequest request = context.Request;

            string acceptEncoding = request.Headers[ "Accept-Encoding" ];

            if ( acceptEncoding == null || acceptEncoding.Length == 0 )
            {
                return;
            }

            // Upper-casing makes the encoding match case-insensitive.
            acceptEncoding = acceptEncoding.ToUpperInvariant();

            HttpResponse response = context.Response;
            
            // When both are listed, gzip wins because it is tested first; a header naming neither
            // leaves the response untouched.
            if ( acceptEncoding.Contains( "GZIP" ) )
            {
                response.AppendHeader( "Content-encoding", "gzip" );
                // The new stream wraps the existing filter, so compression applies to whatever
                // that filter emits.
                response.Filter = new GZipStream( response.Filter, CompressionMode.Compress );
            }
            else if ( acceptEncoding.Contains( "DEFLATE" ) )
            {
                response.AppendHeader( "Content-encoding", "deflate" );
                response.Filter = new DeflateStream( response.Filter, CompressionMode.Compress );
            }
        }
    }

}
