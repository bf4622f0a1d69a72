/*
 * Declares an event that subscribers use to receive a model of type T.
 */
namespace Jallavik.Cms.Framework.UI.MVC
{
    public interface IItemTemplate<T>
    {
        event ModelHandler<T> ModelChangedEvent;
    }
}
