/*
 * Base for a controller that owns a model, a dynamic ViewBag and a list of views. UpdateViews
 * raises ModelChangedEvent, then pushes the given model and the ViewBag into every registered
 * view.
 */
using System.Collections.Generic;
using System.Linq;

using Jallavik.Cms.Contracts;

namespace Jallavik.Cms.Framework.UI.MVC
{
    public abstract class Controller<TM>
        where TM : class, new()
    {
        public delegate void ControllerModelChangedHandler(object sender, ModelChangedArgs<TM> modelChangedArgs);
        public event ControllerModelChangedHandler ModelChangedEvent;

        public List<IView<TM>> Views { get; set; }
        public TM ControllerModel { get; set; }

        protected Controller()
        {
            this.Views = new List<IView<TM>>();
            this.ViewBag = new SafeDynamicClass();
            // The new() constraint lets each controller start with a default model instead of
            // null.
            this.ControllerModel = new TM();
            
        }

        public dynamic ViewBag { get; private set; } 

        public void UpdateViews(TM model)
        {
            // Subscribers see the new model before any view receives it; ControllerModel itself is
            // not reassigned here.
            OnModelChangedEvent(model);
            if (this.Views.Any())
            {
                this.Views.ForEach(v =>
                {
                    v.ViewBag = this.ViewBag;
                    v.Model = model;
                });
            }
        }

        protected void OnModelChangedEvent(TM model)
        {
            var args = new ModelChangedArgs<TM>
            {
                Model = model,
                ViewBag = ViewBag
            };
            // With no subscribers the event is null, so raising it unchecked would throw.
            if (this.ModelChangedEvent != null)
            {
                this.ModelChangedEvent(this, args);
            }
        }
    }
}
