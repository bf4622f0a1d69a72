using System;
using System.Collections.Generic;

namespace Jallavik.Cms.StorableActions
{
    /// <summary>
    /// Defines the methods that a class must implement in order to allow an action to be stored using ActionManager
    /// </summary>
    public interface IStorableActionProvider
    {
        /// <summary>
        /// Creates a new item in storage.
        /// </summary>
        /// <param name="action">The item to store.</param>
        /// <returns>Item updated with identifiers if appropriate.</returns>
        StorableAction Add(StorableAction action);

        /// <summary>
        /// Deletes the stored action with the given id.
        /// </summary>
        void Delete(System.Guid id);
        /// <summary>
        /// Gets one stored action by its global id.
        /// </summary>
        StorableAction Get(Guid id);
        /// <summary>
        /// The Type overloads below select actions by their runtime type. The manager's generic
        /// GetList&lt;T&gt; methods can be built on them.
        /// </summary>
        List<StorableAction> GetList(long userId);
        /// <summary>
        /// Returns stored actions of the given type across all users.
        /// </summary>
        List<StorableAction> GetList(System.Type type);
        /// <summary>
        /// Returns stored actions of the given type for one user.
        /// </summary>
        List<StorableAction> GetList(System.Type type, long userId);
    }
}
