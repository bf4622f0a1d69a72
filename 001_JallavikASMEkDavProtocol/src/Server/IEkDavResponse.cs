/*
 * Reply surface the core writes to: headers, status, content settings and output stream. Only
 * StatusCode can be read back, which Run uses to detect 204.
 */
using System.IO;
using System.Text;

namespace Jallavik.ASM.EkDavProtocol.Server
{
    public interface IEkDavResponse
    {
        void AddHeader(string name, string value);
        void Clear();
        Encoding ContentEncoding { set; }
        long ContentLength { set; }
        string ContentType { set; }
        Stream OutputStream { get; }
        int StatusCode { get; set; }
        string StatusDescription { set; }
    }
}
