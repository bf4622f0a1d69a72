using System;
using System.Collections.Generic;

namespace Jallavik.Cms.StorableActions
{
    /// <summary>
    /// Defines the methods provided by a StorableActionManager.
    /// </summary>
    public interface IStorableActionManager
    {
        /// <summary>
        /// Adds item to storage and returns the item with populated id.
        /// </summary>
        /// <param name="action">Action to store in the database.</param>
        /// <returns>The updated StorableAction context.</returns>
        StorableAction Add(StorableAction action);

        /// <summary>
        /// Deletes the item from storage.
        /// </summary>
        /// <param name="id">Global id of the item.</param>
        void Delete(Guid id);

        /// <summary>
        /// Gets the item from storage.
        /// </summary>
        /// <param name="id">Global id of the item.</param>
        StorableAction Get(Guid id);

        /// <summary>
        /// Gets all items.
        /// </summary>
        /// <param name="userId">Owner of the cart that you need items for</param>
        /// <returns>An enumeration of all items.</returns>
        IEnumerable<StorableAction> GetList(long userId);

        /// <summary>
        /// Gets actions by a given type.
        /// </summary>
        /// <typeparam name="T">Type of action to get</typeparam>
        /// <returns>Actions of a given type</returns>
        IEnumerable<T> GetList<T>() where T : StorableAction;

        /// <summary>
        /// Get actions by a given type.
        /// </summary>
        /// <typeparam name="T">Type of action to get</typeparam>
        /// <returns>Actions of a given type</returns>
        IEnumerable<T> GetList<T>(long userId) where T : StorableAction;
    }
}
