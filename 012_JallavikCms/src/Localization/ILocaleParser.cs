namespace Jallavik.Cms.Localization
{
    using Jallavik.Cms.Common;
    using System.ServiceModel;

    /// <summary>
    /// Parse locale string into Jallavik.Cms.Common.EkEnumeration.
    /// </summary>
    [ServiceContract()]
    public interface ILocaleParser
    {
        /// <summary>
        /// Gets the selected language id.
        /// </summary>
        /// <returns>Selected language id</returns>
        [OperationContract(Name="getSelectedLanguageId")]	
        int getSelectedLanguageId();
    }
}
