using Jallavik.Cms.Widget;

namespace Jallavik.Cms.Widget.Factories
{
    /// <summary>
    /// Resolves the implementation of IWidgetSettingsModel
    /// </summary>
    public class WidgetSettingsFactory
    {
        private static IWidgetSettingsModel _dataModel;

        /// <summary>
        /// Get an instance of a model. Uses Data Provider or Metadata provider depending on configuration.
        /// </summary>
        /// <returns></returns>
        public static IWidgetSettingsModel GetModel()
        {
            // Settings storage is resolved per call through ObjectFactory.
            return Jallavik.Cms.ObjectFactory.GetWidgetSettingsModel();
        }
    }
}
