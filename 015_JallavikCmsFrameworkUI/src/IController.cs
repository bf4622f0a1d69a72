/*
 * Registers and removes views on a controller; AddView has both a typed and an untyped overload.
 */
namespace Jallavik.Cms.Framework.UI
{
    public interface IController<V> where V : IView
    {
        void AddView(V view);
        void AddView(IView view);
        void RemoveView(V view);

    }
}
