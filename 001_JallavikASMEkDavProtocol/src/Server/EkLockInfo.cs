/*
 * Lock details passed by ref to lock calls, so callees can change its fields.
 */
namespace Jallavik.ASM.EkDavProtocol.Server
{
    public struct EkLockInfo
    {
        public string Token;
        public bool Shared;
        public bool Deep;
        public long Timeout;
        public string Owner;
    }
}
