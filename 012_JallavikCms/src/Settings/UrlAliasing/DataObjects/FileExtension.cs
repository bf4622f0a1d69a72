/*
 * Holds one file extension tied to a site. Equality is based on the extension text and the site
 * only.
 */
using System;
using Microsoft.Practices.EnterpriseLibrary.Validation;
using Jallavik.Cms.Common;

namespace Jallavik.Cms.Settings.UrlAliasing.DataObjects
{
    [Serializable]
    public class FileExtension :CmsData<FileExtension>, IEquatable<FileExtension>
    {
        #region Public Properties

        public Int64 Id { get; set; }
        public String Extension { get; set; }
        public Int64 SiteId { get; set; }

        #endregion

        #region IEquatable

        /// <summary>
        /// Id is ignored, and the text comparison is case-sensitive, so ".aspx" and ".ASPX" on the
        /// same site are not equal. List lookups such as Contains use this method.
        /// </summary>
        public bool Equals(FileExtension other)
        {
            return this.Extension == other.Extension && this.SiteId == other.SiteId;
        }

        #endregion
    }
}
