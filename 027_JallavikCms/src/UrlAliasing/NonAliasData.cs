/*
 * Holds a URL with its host, content id, language id and timestamp as public fields.
 */
using System;

namespace Jallavik.Cms.UrlAliasing
{
    class NonAliasData
    {
        public string Url;

        public string Host;

        public long ContentId;

        public long LanguageId;
        public DateTime TimeStamp;
        public NonAliasData()
        {
        }
    }
}
