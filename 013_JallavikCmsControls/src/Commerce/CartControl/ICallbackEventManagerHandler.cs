/*
 * Declares one parameterless Handle method that returns nothing.
 */
namespace Jallavik.Cms.Controls.Commerce.CartControl
{
    public interface ICallbackEventManagerHandler
    {
        void Handle();
    }
}
