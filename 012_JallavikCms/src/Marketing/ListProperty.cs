/*
 * Subscriber list fields, the keys for ISubscriberList.GetList's Criteria argument.
 */
using System;

namespace Jallavik.Cms.Marketing
{
    public enum ListProperty
    {
        Id, 
        Name,
        Type,
        Path, 
        Provider,
        Number_of_Subscribers,
        Archive
    }
}
