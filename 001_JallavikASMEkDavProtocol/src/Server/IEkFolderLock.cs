/*
 * Folder lock contract that adds creating a lock entry for a child name.
 */
using Jallavik.ASM.EkDavProtocol.Response;

namespace Jallavik.ASM.EkDavProtocol.Server
{
    public interface IEkFolderLock : IEkLock
    {
        EkDAVResponse CreateLockNull(string newItemName, ref EkLockInfo lockInfo);
    }
}
