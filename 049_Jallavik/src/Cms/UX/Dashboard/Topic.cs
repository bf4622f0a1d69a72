using System;

namespace Jallavik.Cms.UX.Dashboard
{
    /// <summary>
    /// A saved dashboard query under a title. Id is given when the topic is added.
    /// </summary>
    public class Topic
    {
        public Guid Id { get; set; }

        public string Title { get; set; }

        public Query Query { get; set; }
    }
}
