/*
 * Lock operations on an item; Lock and RefreshLock take the lock info by ref, so results can flow
 * back.
 */
using Jallavik.ASM.EkDavProtocol.Response;

namespace Jallavik.ASM.EkDavProtocol.Server
{
    public interface IEkLock
    {
        EkDAVResponse Lock(ref EkLockInfo lockInfo);
        EkDAVResponse RefreshLock(ref EkLockInfo lockInfo);
        EkDAVResponse Unlock(string lockToken);
        EkLockInfo[] ActiveLocks { get; }
    }
}
