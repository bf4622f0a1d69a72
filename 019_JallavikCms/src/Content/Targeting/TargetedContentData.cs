/*
 * Serializable record of targeted content: a name, a global flag, its segments and page data. The
 * constructor gives each new instance an empty segment list.
 */
using Jallavik.Cms.PageBuilder;
using System;
using System.Collections.Generic;

namespace Jallavik.Cms.Content.Targeting
{
    [Serializable]
    public class TargetedContentData : CmsData<TargetedContentData>
    {
        public TargetedContentData ()
        {
            this.Segments = new List<SegmentData> ();
        }
        public string Name { get; set; }
        public bool IsGlobal { get; set; }
        public List<SegmentData> Segments { get; set; }
        public PageData PageData { get; set; }
    }
}
