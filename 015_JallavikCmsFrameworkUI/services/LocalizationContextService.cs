using Jallavik.Cms.Interfaces.Context;

namespace Jallavik.Cms.Framework.UI.Services
{
    /// <summary>
    /// The culture of the current request's thread.
    /// </summary>
    public class LocalizationContextService : ILocalizationContextService
    {
        public CurrentClientCulture CurrentClientCulture
        {
            get { return new CurrentClientCulture(); }
        }
    }
}
