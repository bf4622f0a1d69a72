/*
 * Abstract base for event handlers that keeps the DrareZa service they work for; the parameterless
 * constructor leaves _service null.
 */
namespace Jallavik.Sync.SyncServices
{
    internal abstract class BaseFileSyncServiceEventHandler
    {
        #region protected members

        protected DrareZa _service;
        #endregion

        #region constructors

        protected BaseFileSyncServiceEventHandler()
        {
        }

        protected BaseFileSyncServiceEventHandler(DrareZa service)
        {
            _service = service;
        }

        #endregion
    }
}
