using System;
using System.IO;
using Jallavik.ASM.EkDavProtocol.Logger;
using Jallavik.ASM.EkDavProtocol.Server;

namespace Jallavik.ASM.EkDavProtocol
{
    /// <summary>
    /// The response body as the handlers write it. While the core calculates the content length
    /// the body is held until Write() sends it with its Content-Length; otherwise each write goes
    /// straight to the response.
    /// </summary>
    internal class EkDavOutputStream : Stream
    {
        private EkBaseDavCore core;
        private MemoryStream buffer = new MemoryStream();

        public EkDavOutputStream(EkBaseDavCore core)
        {
            this.core = core;
        }

        /// <summary>
        /// Adds bytes to the response body; log copies them into the log at Debug level.
        /// </summary>
        public void writeResponse(byte[] bytes, int offset, int count, bool log)
        {
            if (log)
            {
                FileLogger.AppendLogger(bytes, offset, count, LogLevel.Debug);
            }

            if (core.CalculateContentLength)
            {
                buffer.Write(bytes, offset, count);
            }
            else
            {
                core.Response.OutputStream.Write(bytes, offset, count);
            }
        }

        /// <summary>
        /// Sends the held body. A 204 answer carries none, so whatever was held is dropped.
        /// </summary>
        public void Write()
        {
            if (core.Response.StatusCode == 204)
            {
                buffer.SetLength(0);
            }

            if (buffer.Length > 0)
            {
                core.Response.ContentLength = buffer.Length;
                buffer.WriteTo(core.Response.OutputStream);
                buffer.SetLength(0);
            }

            core.Response.OutputStream.Flush();
        }

        public override bool CanRead
        {
            get { return false; }
        }

        public override bool CanSeek
        {
            get { return false; }
        }

        public override bool CanWrite
        {
            get { return true; }
        }

        public override long Length
        {
            get { throw new NotSupportedException(); }
        }

        public override long Position
        {
            get { throw new NotSupportedException(); }
            set { throw new NotSupportedException(); }
        }

        public override void Write(byte[] bytes, int offset, int count)
        {
            writeResponse(bytes, offset, count, true);
        }

        public override void Flush()
        {
        }

        public override int Read(byte[] bytes, int offset, int count)
        {
            throw new NotSupportedException();
        }

        public override long Seek(long offset, SeekOrigin origin)
        {
            throw new NotSupportedException();
        }

        public override void SetLength(long value)
        {
            throw new NotSupportedException();
        }
    }
}
