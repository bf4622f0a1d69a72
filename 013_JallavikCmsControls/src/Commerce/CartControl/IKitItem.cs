namespace Jallavik.Cms.Controls.Commerce.CartControl
{
    /// <summary>
    /// I_kitItem interface.
    /// 
    /// Cart Item contract which is internal to the Commerce cart control.
    /// </summary>
    public interface IKitItem
    {
        /// <summary>
        /// Cart item name.
        /// </summary>
        string Name { get; set; }

        /// <summary>
        /// Kit item option name.
        /// </summary>
        string OptionName { get; set; }
    }
}
