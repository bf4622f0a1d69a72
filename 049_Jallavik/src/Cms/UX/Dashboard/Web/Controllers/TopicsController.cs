/*
 * Exposes topics over Web API by passing each list, fetch, add and delete request straight to the
 * injected ITopicService, which the container supplies.
 */
using System;
using System.Collections.Generic;
using System.Web.Http;

namespace Jallavik.Cms.UX.Dashboard.Web.Controllers
{
    public class TopicsController : ApiController
    {
        private readonly ITopicService topicService;

        public TopicsController(ITopicService topicService)
        {
            this.topicService = topicService;
        }

        public IEnumerable<Topic> Get()
        {
            return topicService.GetAll();
        }

        public Topic Get(Guid id)
        {
            return topicService.Get(id);
        }

        public Guid Add(Topic topic)
        {
            // A missing request body does not reach the service as null; a fixed placeholder topic
            // with its own query text is added instead.
            topic = topic ?? new Topic
            {
                Title = "test-topic",
                Query = new Query
                {
                    Text = "test-text"
                }
            };
            // The caller receives whatever Guid the service assigns to the stored topic.
            return topicService.Add(topic);
        }

        public void Delete(Guid id)
        {
            topicService.Delete(id);
        }
    }
}
