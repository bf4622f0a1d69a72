using System.Configuration.Provider;
using Jallavik.Cms.Common;

namespace Jallavik.Cms.Common.Export.Provider
{
    /// <summary>
    /// An export provider class, which can then export to file or to a string.
    /// </summary>
    public abstract class ExportProvider : ProviderBase, IExport
    {
        #region Constructors

        /// <summary>
        /// Default constructor.
        /// </summary>
        public ExportProvider()
            : base()
        { }

        #endregion

        #region IExport Members

        /// <summary>
        /// Gets the request info
        /// </summary>
        protected EkRequestInformation RequestInformation
        {
            get
            {
                // Lazy lookup so that building a provider during configuration loading never
                // touches request state. The factory is asked each time a subclass reads
                // this property.
                return ObjectFactory.GetRequestInfoProvider().GetRequestInformation();
            }
        }

        /// <summary>
        /// Export to a string.
        /// </summary>
        /// <param name="cmsObject">Object which will be exported.</param>
        /// <returns>string.</returns>
        public abstract string ExportToString(object cmsObject);

        /// <summary>
        /// Export to a file byte array.
        /// </summary>
        /// <param name="cmsObject">Object which will be exported.</param>
        /// <returns>byte array.</returns>
        public abstract byte[] ExportToFile(object cmsObject);

        /// <summary>
        /// Export to a file byte array.
        /// </summary>
        /// <param name="cmsObject">Object which will be exported.</param>
        /// <param name="requestinfo">User Data</param>
        /// <returns>byte array.</returns>
        public abstract byte[] ExportToFile(object cmsObject, EkRequestInformation requestinfo);
        #endregion
    }
}
