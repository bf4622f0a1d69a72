/*
 * Sync outcome codes; None is zero and the others are the single bits 1, 2 and 4.
 */
namespace Jallavik.Cms.Sync.Client
{
    public enum SyncResult
    {
        None = 0,
        Success = 1,
        Failed = 2,
        Warning = 4
    }
}
