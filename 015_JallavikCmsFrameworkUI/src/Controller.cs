/*
 * Holds a controller's views of type V in a list. The IView overload casts to V, so a view of
 * another type throws. Removal ignores views that are not present.
 */
using System.Collections.Generic;
using Jallavik.Cms.Common;

namespace Jallavik.Cms.Framework.UI
{    
    public abstract class Controller<V> : IController<V>  where V: IView
    {

        protected List<V> views;

        public Controller ()
        {
            views = new List<V> ();
        }

        public void AddView (V view)
        {
            views.Add (view);
        }

        public void AddView (IView view)
        {
            AddView ((V)view);
        }

        public void RemoveView (V view)
        {
            if (views.IndexOf (view) >= 0) { views.Remove (view); }
        }
    }
}
