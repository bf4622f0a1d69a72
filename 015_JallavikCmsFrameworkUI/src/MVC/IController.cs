/*
 * Links a controller to its views, a class-typed model and a read-only view bag.
 */
using System.Collections.Generic;

namespace Jallavik.Cms.Framework.UI.MVC
{
    public interface IController<TM> where TM : class
    {
        List<IView<TM>> Views { get; set; }
        TM ControllerModel { get; set; }
        object ViewBag { get; }
    }
}
