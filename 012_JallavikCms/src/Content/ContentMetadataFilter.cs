/*
 * Fixes the criteria filter's field type to ContentMetadataProperty and adds nothing else.
 */
namespace Jallavik.Cms.Content
{
    using Jallavik.Cms.Common;
    using System;

    [Serializable]
    public class ContentMetadataFilter : CriteriaFilter<ContentMetadataProperty> { }
}
