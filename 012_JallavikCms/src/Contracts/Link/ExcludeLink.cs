/*
 * Holds a URL together with an exclude path; the constructor stores both strings as given, without
 * checks.
 */
namespace Jallavik.Cms.Contracts.Link
{
    public class ExcludeLink
    {
        public ExcludeLink(string url, string excludePath)
        {
            Url = url;
            ExcludePath = excludePath;
        }

        public string ExcludePath
        {
            get;
            set;
        }

        public string Url
        {
            get;
            set;
        }
    }
}
