/*
 * Shared contract for every item in the tree: copy, move, delete and property reads and writes
 * each return an EkDAVResponse. GetProperties takes the array by ref, so an implementation can
 * replace it.
 */
using System;
using Jallavik.ASM.EkDavProtocol.Response;

namespace Jallavik.ASM.EkDavProtocol.Server
{
    public interface IEkFolderPathItem
    {
        EkDAVResponse CopyTo(IEkDavFolder folder, IEkFolderPathItem item, string destName, bool deep);
        EkDAVResponse Delete();
        EkDAVResponse GetProperties(ref Property[] props);
        EkDAVResponse MoveTo(IEkDavFolder folder, IEkFolderPathItem item, string destName);
        EkDAVResponse UpdateProperties(Property[] setProps, Property[] delProps);

        DateTime Created { get; }
        DateTime Modified { get; }
        string Name { get; }
        IEkDavFolder Parent { get; }
    }
}
