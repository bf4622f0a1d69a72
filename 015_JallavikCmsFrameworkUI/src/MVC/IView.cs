/*
 * A view holds a model and a view bag, and pairs ModelUpdateEvent with a SendUpdateEvent method.
 */
namespace Jallavik.Cms.Framework.UI.MVC
{
    public interface IView<TM>
    {
        event ModelHandler<TM> ModelUpdateEvent;

        void SendUpdateEvent(object sender, TM model);

        object ViewBag { get; set;  }
        TM Model { get; set; }
    }
}
