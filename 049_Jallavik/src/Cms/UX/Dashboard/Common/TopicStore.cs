using System;
using System.Collections.Generic;
using System.Linq;

namespace Jallavik.Cms.UX.Dashboard.Common
{
    /// <summary>
    /// The topics added while the application runs, kept in memory and shared by every topic
    /// service instance, in the order they were added.
    /// </summary>
    public static class TopicStore
    {
        private static readonly List<Topic> topics = new List<Topic>();
        private static readonly object topicsLock = new object();

        public static IEnumerable<Topic> GetAll()
        {
            lock (topicsLock)
            {
                return topics.ToList();
            }
        }

        /// <summary>
        /// Gives null when no topic has this id.
        /// </summary>
        public static Topic Get(Guid id)
        {
            lock (topicsLock)
            {
                return topics.FirstOrDefault(t => t.Id == id);
            }
        }

        /// <summary>
        /// Stores the topic under a new id and gives that id.
        /// </summary>
        public static Guid Add(Topic topic)
        {
            lock (topicsLock)
            {
                topic.Id = Guid.NewGuid();
                topics.Add(topic);
                return topic.Id;
            }
        }

        /// <summary>
        /// Removes the topic; an id that no topic has is left alone.
        /// </summary>
        public static void Delete(Guid id)
        {
            lock (topicsLock)
            {
                topics.RemoveAll(t => t.Id == id);
            }
        }
    }
}
