namespace Jallavik.Cms.StorableActions
{
    /// <summary>
    /// Provides a mechanism for serializing and deserializing StorableAction objects.
    /// </summary>
    public interface IStorableActionSerializer
    {
        /// <summary>
        /// Serializes a StorableAction object.
        /// </summary>
        /// <param name="action">The action to serialize.</param>
        /// <returns>Serialized version of the action.</returns>
        string Serialize(StorableAction action);

        /// <summary>
        /// Deserializes a StorableAction object.
        /// </summary>
        /// <param name="data">The serialized action.</param>
        /// <returns>The action.</returns>
        StorableAction Deserialize(string data);
    }
}
