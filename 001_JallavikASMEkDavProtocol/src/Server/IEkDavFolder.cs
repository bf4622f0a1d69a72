/*
 * A folder item that lists its children and creates subfolders or resources by name, each call
 * returning a status result.
 */
using System.IO;
using Jallavik.ASM.EkDavProtocol.Response;

namespace Jallavik.ASM.EkDavProtocol.Server
{
    public interface IEkDavFolder : IEkFolderPathItem
    {
        IEkFolderPathItem[] Children { get; }
        EkDAVResponse CreateFolder(string name);
        EkDAVResponse CreateResource(string name, Stream content, string contentType);
    }
}
