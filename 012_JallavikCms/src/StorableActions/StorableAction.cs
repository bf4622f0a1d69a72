/*
 * Base type for a named action, tagged with a creator ID, that runs against a list of token
 * sources. The base Execute returns null, so subclasses override it to produce a
 * StorableActionResult.
 */
using System;
using System.Collections.Generic;
using System.Runtime.Serialization;

namespace Jallavik.Cms.StorableActions
{
    [Serializable()]
    public class StorableAction
    {
        public StorableAction()
        {
            Id = Guid.Empty;
        }

        public Guid Id { get; set; }
        [DataMember()]
        public string Name { get; set; }
        [DataMember()]
        public long Creator { get; set; }

        public virtual StorableActionResult Execute(List<IStorableActionTokenSource> tokenSource)
        {
            return null;
        }    
    }

    [Serializable()]
    public class StorableActionResult
    {
        public StorableActionResult()
        {
        }
    }
}
