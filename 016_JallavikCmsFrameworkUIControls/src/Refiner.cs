/*
 * Refiner set in markup: Name and Type are mapped into a Refinement for searches, and DoTransform
 * runs any Transform handlers on a facet group.
 */
using System;
using Jallavik.Cms.Framework.Search;

namespace Jallavik.Cms.Framework.UI.Controls
{
    [Serializable]
    public class Refiner
    {
        public string Name { get; set; }

        public RefinerType Type { get; set; }

        public event Action<FacetGroup> Transform;

        public void DoTransform(FacetGroup group)
        {
            if (this.Transform != null)
            {
                this.Transform(group);
            }
        }
    }
}
