/*
 * Event arguments carrying a changed model of reference type T together with a dynamic ViewBag.
 */
using Jallavik.Cms.Framework.UI.MVC;
using System;

namespace Jallavik.Cms.Framework.UI.MVC
{
    [Serializable]
    public class ModelChangedArgs<T>: EventArgs where T: class
    {
        public dynamic ViewBag { get; set; }
        public T Model { get; set; }
    }
}
