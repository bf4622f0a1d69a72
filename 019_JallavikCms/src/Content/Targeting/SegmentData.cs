using System;
using System.Collections.Generic;
using Jallavik.Cms.Content.Targeting.Rules;
using Newtonsoft.Json;

namespace Jallavik.Cms.Content.Targeting
{
    /// <summary>
    /// A named set of targeting rules; the rules are stored as JSON.
    /// </summary>
    [Serializable]
    public class SegmentData : CmsData<SegmentData>
    {
        public SegmentData()
        {
            this.Rules = new List<Rule>();
        }
        public string Name { get; set; }
        public bool IsGlobal { get; set; }
        public List<Rule> Rules { get; set; }

        /// <summary>
        /// The rules as the JSON that is stored for the segment.
        /// </summary>
        public string ToJson()
        {
            return JsonConvert.SerializeObject(this.Rules);
        }
    }
}
