/*
 * Holds a site string, a list of UrlAliasRegExData entries and a timestamp as public fields.
 */
using System.Collections.Generic;
using System;

namespace Jallavik.Cms.UrlAliasing
{
    class RegExCacheData
    {
        public string Site;
        public List<UrlAliasRegExData> data;
        public DateTime TimeStamp;

        public RegExCacheData()
        {

        }
    }
}
