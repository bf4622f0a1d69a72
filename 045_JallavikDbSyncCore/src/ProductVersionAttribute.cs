/*
 * Attribute carrying one product version string, fixed in the constructor and read back through
 * ProductVersion; the string is stored without checks.
 */
using System;

namespace Jallavik.DbSync.Core
{
    [Serializable]
    public sealed class ProductVersionAttribute: Attribute
    {
        private readonly string productVersion;

        public ProductVersionAttribute(string productVersion)
        {
            this.productVersion = productVersion;
        }

        public string ProductVersion
        {
            get { return productVersion; }
        }
    }
}
