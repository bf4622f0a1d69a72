namespace Jallavik.Cms.Content.Targeting.Rules
{
    /// <summary>
    /// Interface with the Order property.
    /// </summary>
    public interface IOrderMetadata
    {
        /// <summary>
        /// Order property can be used in a manager for ordering the data.
        /// </summary>
        int Order { get; }
    }
}
