/*
 * Forwards every export call to a provider that is looked up by name in
 * ExportProviderManager.Providers, so all three export methods share one lookup and differ only in
 * the arguments they pass on.
 */
namespace Jallavik.Cms.Common.Export
{
    using Jallavik.Cms.Common.Export.Provider;

    public class ExportManager : IExport
    {
        /// <summary>
        /// This is the provider key, and it is read again on each call, so a SetProvider change
        /// applies to the next export.
        /// </summary>
        private string currentProvider = "PDFExportProvider";

        public ExportManager()
        {
        }

        public byte[] ExportToFile(object cmsObject)
        {
            return ExportProviderManager.Providers[currentProvider]
                .ExportToFile(cmsObject);
        }

        public byte[] ExportToFile(object cmsObject, EkRequestInformation requestinfo)
        {
            return ExportProviderManager.Providers[currentProvider]
                .ExportToFile(cmsObject, requestinfo);
        }

        public string ExportToString(object cmsObject)
        {
            return ExportProviderManager.Providers[currentProvider]
                .ExportToString(cmsObject);
        }

        public void SetProvider(string name)
        {
            currentProvider = name;
        }
    }
}
