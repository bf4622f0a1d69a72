/*
 * Named scoring system record with an Id and a map from event name to integer points. The
 * constructor sets only Name, so Events stays null until assigned.
 */
using System;
using System.Collections.Generic;

using Jallavik.Cms.Common;
using Jallavik.Cms.Workarea.Framework.Attributes;

namespace Jallavik.Cms.Marketing
{
    [Serializable, WorkareaLocalization("scoringsystem"), WorkareaQuery(typeof(ScoringSystemProperty))]
    public class ScoringSystemData : ICmsDataObject
    {
        public ScoringSystemData(string name)
        {
            this.Name = name;
        }

        [Workarea("generic id", true, false, false, true)]
        public long Id { get; set; }
        [Workarea("lbl name")]
        public string Name { get; set; }
        [Workarea("lbl scoringsystem events")]
        public Dictionary<string, int> Events { get; set; }
    }
}
