using System;
using System.Xml;

namespace Jallavik.Cms.Workarea.Dms
{
    /// <summary>
    /// Resolves the URIs a menu stylesheet names (xsl:include, xsl:import, document()) against the
    /// stylesheet's own location.
    /// </summary>
    public class MyResolver : XmlUrlResolver
    {
        private readonly Uri baseUri;

        public MyResolver(Uri baseUri)
        {
            this.baseUri = baseUri;
        }

        public override Uri ResolveUri(Uri baseUri, string relativeUri)
        {
            return base.ResolveUri(baseUri ?? this.baseUri, relativeUri);
        }
    }
}
