using System;
using System.Collections.Generic;

namespace Jallavik.Cms.UX.Dashboard
{
    /// <summary>
    /// The dashboard's topics: list, read by id (null when there is none), add (giving the new id)
    /// and delete.
    /// </summary>
    public interface ITopicService
    {
        IEnumerable<Topic> GetAll();

        Topic Get(Guid id);

        Guid Add(Topic topic);

        void Delete(Guid id);
    }
}
