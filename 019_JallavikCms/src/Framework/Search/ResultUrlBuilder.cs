/*
 * Extends UriBuilder so that one string holding a path, query and fragment can be split into those
 * parts, or read back joined in that order.
 */
namespace Jallavik.Cms.Framework.Search
{
    using Jallavik.Cms.Framework.Search;
    using System;
    using Jallavik.Cms.Search;

    internal class ResultUrlBuilder : UriBuilder
    {
        public string RelativePath
        {
            get
            {
                return string.Format("{0}{1}{2}", this.Path ?? string.Empty, this.Query ?? string.Empty, this.Fragment ?? string.Empty);
            }
            set
            {
                if (value != null)
                {
                    var sourcePath = value;

                    // The fragment is split off before the query because it comes after '?'. For
                    // "a?x=1#f" this gives fragment "f", then query "x=1", then path "a".
                    // UriBuilder stores each part with its '#' or '?' marker, so the Replace calls
                    // remove the marker too, and the Trim keeps the marker from being doubled.
                    if (sourcePath.Contains("#"))
                    {
                        this.Fragment = sourcePath.Substring(sourcePath.LastIndexOf("#")).Trim('#');

                        sourcePath = string.IsNullOrEmpty(this.Fragment) ? sourcePath : sourcePath.Replace(this.Fragment, string.Empty);
                    }

                    if (sourcePath.Contains("?"))
                    {
                        this.Query = sourcePath.Substring(sourcePath.IndexOf("?")).Trim('?');

                        sourcePath = string.IsNullOrEmpty(this.Query) ? sourcePath : sourcePath.Replace(this.Query, string.Empty);
                    }

                     // A blank remainder leaves UriBuilder's existing Path in place.
                     if (!string.IsNullOrWhiteSpace(sourcePath))
                    {
                        this.Path = sourcePath;
                    }
                }
            }
        }
    }
}
