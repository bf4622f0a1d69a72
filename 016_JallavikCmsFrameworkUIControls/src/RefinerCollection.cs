/*
 * Typed, serializable list so markup can fill a controller's Refiners collection.
 */
using System.Collections.Generic;

namespace Jallavik.Cms.Framework.UI.Controls
{
    [System.Serializable]
    public class RefinerCollection : List<Refiner>
    {
    }
}
