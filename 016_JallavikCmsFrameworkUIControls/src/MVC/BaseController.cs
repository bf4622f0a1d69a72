using System;
using System.Collections.Generic;
using System.Reflection;
using System.Web;
using System.Web.UI;

namespace Jallavik.Cms.Framework.UI.Controls.MVC
{
  using Jallavik.Cms.Framework.UI.Controls.Core;
  using Jallavik.Cms.Framework.UI.MVC;

  [ParseChildren(ChildrenAsProperties = true)]
  public abstract class BaseController<TC, TM> : Control where TC : class, UI.MVC.IController<TM> where TM : class, new()
  {
    public TC Controller
    {
      get
      {
        // Looked up by ID on every access. It returns the controller registered in OnInit, so it
        // is not valid before OnInit runs.
        return (TC)ControllerRegistry.Get<TM>(this.ID);
      }
    }

    public IDictionary<Type, object> Properties { get; set; }
    public string ControllerType { get; set; }

    protected override void OnInit(EventArgs e)
    {
      // If ControllerType is empty, the factory is keyed by TC's full name. Otherwise the
      // configured type name picks the implementation.
      ControllerRegistry.Set<TM>(this.ID, (UI.MVC.IController<TM>)(String.IsNullOrEmpty(ControllerType)
                                                          ? Jallavik.Cms.Framework.UI.ControllerFactory.Get<TC, TM>(typeof(TC).FullName)
                                                          : Jallavik.Cms.Framework.UI.ControllerFactory.Get<TC, TM>(this.ControllerType)));

      // Throws if another controller on the same request already used this ID. IDs must therefore
      // be unique across the whole page, not just the naming container.
      AddController(this);

      // The model-changed event is forwarded only when the controller derives from Controller<TM>.
      // Other UI.MVC.IController<TM> implementations never raise ModelChangedEvent here.
      var controller = this.Controller as Jallavik.Cms.Framework.UI.MVC.Controller<TM>;
      if (controller != null)
      {
        controller.ModelChangedEvent += observe_ModelChangedEvent;
      }

      base.OnInit(e);
    }

    void observe_ModelChangedEvent(object sender, ModelChangedArgs<TM> modelChangedArgs)
    {
      if (ModelChangedEvent != null)
      {
        ModelChangedEvent(sender, modelChangedArgs);
      }
    }

    public static String GetName(ParameterInfo parameter)
    {
      return parameter.Name;
    }

    protected override void OnLoad(EventArgs e)
    {
      base.OnLoad(e);
    }

    public event Jallavik.Cms.Framework.UI.MVC.Controller<TM>.ControllerModelChangedHandler ModelChangedEvent;

    internal static void AddController<T0, T1>(BaseController<T0, T1> controller) where T0 : class, UI.MVC.IController<T1> where T1 : class, new()
    {
      // HttpContext.Items lives for one request, so this registry is reset on each page request.
      if (HttpContext.Current.Items[GetControllerKey(controller.ID)] == null)
      {
        HttpContext.Current.Items[GetControllerKey(controller.ID)] = controller;
      }
      else
      {
        throw new Exception(String.Format("Controller with ID '{0}' already registered on the page.", controller.ID));
      }
    }

    // Reading http://msdn.microsoft.com/en-us/library/system.web.httpcontext.items(v=vs.110).aspx
    // ASP.NET reserves names that begin with the __ (double underscore) and System.Web. (for example, __SavedExceptionLogged and System.Web.ModelStateExtraErrorKey) 
    // for internal use. To avoid collisions with existing or future names, 
    // we recommend that you choose names which do not contain a dot character for pages and controls.
    // Therefore prefix with jallavik:ui:control:
    //
    private static object GetControllerKey(string id) 
    {
      return "jallavik:ui:control:" + id;
    }
  }
}
