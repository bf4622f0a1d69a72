using Jallavik.Cms.UX.Dashboard.Common;
using System;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using System.Web;

namespace Jallavik.Cms.UX.Dashboard.Web.Mocks
{
    [ExcludeFromCodeCoverage]
    public class MockTopicService : ITopicService
    {
        /// <summary>
        /// Returns a new list on every call, twelve fixed topics followed by those added, so
        /// callers may modify it without affecting later results.
        /// </summary>
        public IEnumerable<Topic> GetAll()
        {
            var result = new List<Topic>();

            // Only the first topic's query text differs from its title; every other entry reuses
            // the title as its query text.
            result.Add(new Topic { Title = "My Content", Query = new Query() { Text = "Default Content" } });
            result.Add(new Topic { Title = "Content Topic", Query = new Query() { Text = "Content Topic" } });
            result.Add(new Topic { Title = "Topic - A", Query = new Query() { Text = "Topic - A" } });
            result.Add(new Topic { Title = "Topic - B", Query = new Query() { Text = "Topic - B" } });
            result.Add(new Topic { Title = "Topic - C", Query = new Query() { Text = "Topic - C" } });
            result.Add(new Topic { Title = "Topic - D", Query = new Query() { Text = "Topic - D" } });
            result.Add(new Topic { Title = "Topic - E", Query = new Query() { Text = "Topic - E" } });
            result.Add(new Topic { Title = "Topic - F", Query = new Query() { Text = "Topic - F" } });
            result.Add(new Topic { Title = "Topic - G", Query = new Query() { Text = "Topic - G" } });
            result.Add(new Topic { Title = "Topic - H", Query = new Query() { Text = "Topic - H" } });
            result.Add(new Topic { Title = "Topic - I", Query = new Query() { Text = "Topic - I" } });
            result.Add(new Topic { Title = "Topic - K", Query = new Query() { Text = "Topic - K" } });
            result.AddRange(TopicStore.GetAll());

            return result;
        }


        /// <summary>
        /// Get, Add and Delete work on the topics added in memory (TopicStore); Get gives null for
        /// an id that none of them has.
        /// </summary>
        public Topic Get(Guid id)
        {
            return TopicStore.Get(id);
        }

        public Guid Add(Topic topic)
        {
            return TopicStore.Add(topic);
        }

        public void Delete(Guid id)
        {
            TopicStore.Delete(id);
        }
    }
}
