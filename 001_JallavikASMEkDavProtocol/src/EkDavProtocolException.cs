/*
 * Carries an HTTP status code and description for a failed WebDAV request, for example 400 for a
 * bad Depth header or body, or 501 for an unsupported depth.
 */
using System;
using Jallavik.ASM.EkDavProtocol.Server;


namespace Jallavik.ASM.EkDavProtocol
{
    internal class EkDavProtocolException : ApplicationException
    {
        public int code;
        public string description;

        public EkDavProtocolException(int code, string description) : base()
                                                                    {
                                                                        this.code = code;
                                                                        this.description = description;
                                                                    }
    }
}
