namespace Jallavik.Cms.Framework.UI
{
    using System.ComponentModel;
    using System.IO;
    using System.Text.RegularExpressions;
    using System.Web;
    using Jallavik.Cms.Interfaces.Context;

    /// <summary>
    ///     Provides a regular expression evaluator for URL's within a CSS file.
    /// </summary>
    [EditorBrowsable(EditorBrowsableState.Never)]
    public class UrlRegExEvaluator
    {
        /// <summary>
        /// The local path of the css.
        /// </summary>
        private string cssPathSafe;

        /// <summary>
        /// The site path.
        /// </summary>
        private string sitePath;

        /// <summary>
        /// The workarea path.
        /// </summary>
        private string workareaPath;

        /// <summary>
        /// The site root.
        /// </summary>
        private string siteRoot;

        /// <summary>
        /// Initializes a new instance of the <see cref="Jallavik.Cms.Framework.UI.UrlRegExEvaluator"/> class.
        /// </summary>
        /// <param name="cssPath">A valid path to a CSS file.</param>
        public UrlRegExEvaluator(string cssPath)
        {
            ICmsContextService cmsContextService = ServiceFactory.CreateCmsContextService();
            // This keeps only the directory part. For example, "/site/css/main.css" becomes
            // "/site/css/". Every occurrence of the file name is removed, not just the last one.
            this.cssPathSafe = cssPath.Replace("//", "/").Replace(Path.GetFileName(cssPath), string.Empty);
            this.sitePath = cmsContextService.SitePath + "/";
            this.workareaPath = cmsContextService.WorkareaPath;
            // A site path of "/" plus the appended "/" becomes "//", which is collapsed here to
            // "/".
            this.siteRoot = sitePath.Replace("//", "/");
        }

        /// <summary>
        ///     Evaluates a regular expression match for css url's and relativises the path to the cms.
        /// </summary>
        /// <param name="match">An instance of a regular expression match.</param>
        /// <returns>The relative css rule for an embeded resource.</returns>
        public string MatchEvaluator(Match match)
        {
            string res = match.Value;
            try
            {
                string path;
                var compareTo = "^url\\s*(?::)?\\s*\\(\\s*(?:'|\\\\'|\"|\\\\\")?(.*?)(?:'|\\\\'|\"|\\\\\")*\\s*\\)$";
                var whereMatchReplacement = "$1";
                // Surrounding spaces are removed and the quotes and url() wrapper are stripped. For example,
                // "url( 'img/a.png' )" becomes "img/a.png".
                path = Regex.Replace(res.Trim(), compareTo, whereMatchReplacement, RegexOptions.Multiline);

                ////If it starts with site name skip it. if it starts with http, skip it
                if (path.StartsWith(this.siteRoot) == false && path.StartsWith("http") == false)
                {
                    var file = string.IsNullOrEmpty(path) ? string.Empty : System.IO.Path.GetFileName(path);
                    path = string.IsNullOrEmpty(file) ? path : path.Replace(file, string.Empty);
                    try
                    {
                        ////root it here
                        ////Finish rooting the path
                        path = string.IsNullOrEmpty(path) ? "./" : path;
                        // The relative directory is resolved against the stylesheet's folder. For
                        // example, "/site/css/" and "../img/" give "/site/img/".
                        res = VirtualPathUtility.Combine(this.cssPathSafe, path);
                        res = "url('" + res + file + "')";
                    }
                    catch
                    {
                        // If the path cannot be combined, the original url() text is kept
                        // unchanged.
                        res = match.Value;
                    }
                }
            }
            catch (System.ApplicationException ex)
            {
                string error = ex.Message;
            }

            return res;
        }
    }
}
