/*
 * A content item that exposes its length and type, saves new content from a stream, and writes the
 * range given by start index and count to an output stream.
 */
using System.IO;
using Jallavik.ASM.EkDavProtocol.Response;

namespace Jallavik.ASM.EkDavProtocol.Server
{
    public interface IEkResource : IEkFolderPathItem
    {
        long ContentLength { get; }
        string ContentType { get; }

        EkDAVResponse SaveFromStream(Stream content, string contentType);
        EkDAVResponse WriteToStream(Stream output, long startIndex, long count);
    }
}
