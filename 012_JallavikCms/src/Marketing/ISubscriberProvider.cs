namespace Jallavik.Cms.Marketing
{
    using System.Collections.Generic;

    /// <summary>
    /// Source of subscribers held outside the platform, looked up by the provider's own unique id.
    /// </summary>
    public interface ISubscriberProvider
    {
        /// <summary>
        /// Gets a Subscriber
        /// </summary>
        /// <param name="uniqueId">Subscriber unique Id</param>
        /// <returns>Subscriber information</returns>
        SubscriberData GetItem(string uniqueId);

        /// <summary>
        /// Gets List of Subscriber
        /// </summary>
        /// <returns>List of Subscriber</returns>
        List<SubscriberData> GetList(SubscriberCriteria criteria);
    }
}
