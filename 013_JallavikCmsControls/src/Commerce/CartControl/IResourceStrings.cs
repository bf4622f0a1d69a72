namespace Jallavik.Cms.Controls.Commerce.CartControl
{
    /// <summary>
    /// I_resourceStrings interface.
    /// 
    /// Used to return resource strings.
    /// </summary>
    public interface IResourceStrings
    {
        /// <summary>
        /// Localized strings returned to XML stream.
        /// </summary>
        /// <param name="key"></param>
        /// <param name="defaultText"></param>
        /// <returns></returns>
        string Get(string key, string defaultText);
    }
}
