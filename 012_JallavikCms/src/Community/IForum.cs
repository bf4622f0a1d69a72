/*
 * Adds to ICmsObject one call that updates a topic's statistics by id.
 */
using Jallavik.Cms.Common;
using Jallavik.Cms.Community;

namespace Jallavik.Cms.Community
{
    /// <summary>
    /// Artificial object
    /// </summary>
    public interface IForum : ICmsObject
    {
        void UpdateStatisticsForTopic(long topicId);
    }
}
