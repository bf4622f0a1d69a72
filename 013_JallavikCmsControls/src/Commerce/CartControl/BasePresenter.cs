namespace Jallavik.Cms.Controls.Commerce.CartControl
{
    /// <summary>
    /// This class has no members, so presenters that derive from it gain nothing from it.
    /// </summary>
    internal class BasePresenter
    {
    } // End of BasePresenter
}
