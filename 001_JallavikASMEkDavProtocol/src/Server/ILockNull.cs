/*
 * A lockable path item that can be converted into a folder or into a resource with content.
 */
using Jallavik.ASM.EkDavProtocol.Response;

namespace Jallavik.ASM.EkDavProtocol.Server
{
    public interface ILockNull : IEkFolderPathItem, IEkLock
    {
        EkDAVResponse ConvertToFolder();
        EkDAVResponse ConvertToResource(System.IO.Stream content, string contentType);
    }
}
