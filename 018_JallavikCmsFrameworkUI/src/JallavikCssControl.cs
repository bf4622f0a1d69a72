namespace Jallavik.Cms.Framework.UI
{
    using System;
    using System.IO;
    using System.Text.RegularExpressions;
    using System.Web;
    using System.Web.Caching;
    using System.Web.UI;
    using System.Web.UI.HtmlControls;
    using Jallavik.Cms.Framework.UI.Registration;
    using Jallavik.Cms.Framework.UI.Registration.Css;
    using Jallavik.Cms.Interfaces.Context;

    /// <summary>
    ///     Provides logic for registering a CSS control.
    /// </summary>
    internal class JallavikCssControl : JallavikRegistrationControl
    {
        /// <summary>
        ///     A control to handle the next control.
        /// </summary>
        private JallavikCssControl _next;

        /// <summary>
        ///     A control to handle the previous control.
        /// </summary>
        private JallavikCssControl _previous;

        /// <summary>
        /// Gets or sets the next control.
        /// </summary>
        public JallavikCssControl Next
        {
            get
            {
                if (this._next == null)
                {
                    // The search starts just after this control's own index, so this control is
                    // not found itself.
                    int offset = this.Parent.Controls.IndexOf(this);
                    for (int i = offset + 1; i < this.Parent.Controls.Count; i++)
                    {
                        if (this.Parent.Controls[i] is JallavikCssControl)
                        {
                            this._next = (JallavikCssControl)this.Parent.Controls[i];
                            break;
                        }
                    }
                }

                return this._next;
            }

            set
            {
                // Inserts the new control straight after this one in the parent; the control must
                // already have a parent.
                this.Parent.Controls.AddAt(this.Parent.Controls.IndexOf(this) + 1, value);
                this._next = value;
            }
        }

        /// <summary>
        /// Gets or sets the previous control.
        /// </summary>
        public JallavikCssControl Previous
        {
            get
            {
                if (this._previous == null)
                {
                    int offset = this.Parent.Controls.IndexOf(this);
                    // The search starts just before this control's own index and goes backwards, so
                    // this control is not found itself.
                    for (int i = offset - 1; i >= 0; i--)
                    {
                        if (this.Parent.Controls[i] is JallavikCssControl)
                        {
                            this._previous = (JallavikCssControl)this.Parent.Controls[i];
                            break;
                        }
                    }
                }

                return this._previous;
            }

            set
            {
                // Inserting at this control's index places the new control before it.
                this.Parent.Controls.AddAt(this.Parent.Controls.IndexOf(this), value);
                this._previous = value;
            }
        }

        /// <summary>
        ///     Creates an instance of the JallavikCssControl object.
        /// </summary>
        /// <param name="path">The path.</param>
        /// <param name="media">Media media against to CSS registrations. This should be one of the standard
        /// CSS media attributes, or a valid media query as specified in <a href="http://www.w3.org/TR/css3-mediaqueries/">CSS 3 Media Queries</a></param>
        /// <returns>An instance of the <see cref="Jallavik.Cms.Framework.UI.JallavikCssControl"/> class.</returns>
        public static JallavikCssControl Create(string path, string media)
        {
            var control = new JallavikCssControl();
            control.TagName = "link";
            control.Attributes.Add("rel", "stylesheet");
            control.Attributes.Add("href", path);
            control.Attributes.Add("type", "text/css");

            if (string.IsNullOrEmpty(media) == false)
            {
                control.Attributes.Add("media", media);
            }

            return control;
        }

        /// <summary>
        /// Gets an instance of a CSS registration control.
        /// </summary>
        /// <param name="path">A valid path to the file.</param>
        /// <param name="media">Media media against to CSS registrations. This should be one of the standard
        /// CSS media attributes, or a valid media query as specified in <a href="http://www.w3.org/TR/css3-mediaqueries/">CSS 3 Media Queries</a></param>
        /// <param name="minify">Whether to minify the css.</param>
        /// <param name="aggregate">Whether to aggregate the css.</param>
        /// <returns>An instance of the <see cref="Jallavik.Cms.Framework.UI.JallavikCssControl"/> class.</returns>
        public static JallavikCssControl Create(string path, string media, bool minify, bool aggregate)
        {
            JallavikCssControl pluginControl;
            if (aggregate)
            {
                // Aggregation takes precedence over minification; a plain link is created only
                // when neither is requested.
                pluginControl = AggregatedCssControl.Create(path, media, minify);
            }
            else if (minify)
            {
                pluginControl = MinifiedCssControl.Create(path, media);
            }
            else
            {
                pluginControl = JallavikCssControl.Create(path, media);
            }

            return pluginControl;
        }

        /// <summary>
        ///     Returns the current CSS control.
        /// </summary>
        /// <param name="control">The control.</param>
        /// <param name="prepend">Whether to prepend.</param>
        /// <returns>An instance of the <see cref="Jallavik.Cms.Framework.UI.JallavikCssControl"/> class.</returns>
        public static JallavikCssControl Current(Control control, bool prepend = false)
        {
            Control header = JallavikCssControl.GetHeader(control);
            JallavikCssControl pluginControl = null;

            if (prepend)
            {
                // When prepending, the first CSS control in the header is chosen; otherwise the
                // last one.
                for (int i = 0; i < header.Controls.Count; i++)
                {
                    if (header.Controls[i] is JallavikCssControl)
                    {
                        pluginControl = header.Controls[i] as JallavikCssControl;
                        break;
                    }
                }
            }
            else
            {
                for (int i = header.Controls.Count - 1; i >= 0; i--)
                {
                    if (header.Controls[i] is JallavikCssControl)
                    {
                        pluginControl = header.Controls[i] as JallavikCssControl;
                        break;
                    }
                }
            }

            return pluginControl;
        }

        /// <summary>
        /// Append CSS to the Next aggregation or create a new CSS control for this file.
        /// </summary>
        /// <param name="path">A valid path to the file.</param>
        /// <param name="media">Media media against to CSS registrations. This should be one of the standard
        /// CSS media attributes, or a valid media query as specified in <a href="http://www.w3.org/TR/css3-mediaqueries/">CSS 3 Media Queries</a></param>
        /// <param name="minify">Whether to minify the css.</param>
        /// <param name="aggregate">Whether to aggregate the css.</param>
        public virtual void Append(string path, string media, bool minify, bool aggregate)
        {
            // A following aggregated control absorbs the file; anything else gets a new control
            // inserted after this one.
            if (aggregate && this.Next is AggregatedCssControl)
            {
                this.Next.Append(path, media, minify, aggregate);
            }
            else
            {
                this.Next = JallavikCssControl.Create(path, media, minify, aggregate);
            }
        }

        /// <summary>
        /// Prepends the file to the head.
        /// </summary>
        /// <param name="path">A valid path to the file.</param>
        /// <param name="media">Media media against to CSS registrations. This should be one of the standard
        /// CSS media attributes, or a valid media query as specified in <a href="http://www.w3.org/TR/css3-mediaqueries/">CSS 3 Media Queries</a></param>
        /// <param name="minify">Whether to minify the css.</param>
        /// <param name="aggregate">Whether to aggregate the css.</param>
        public virtual void Prepend(string path, string media, bool minify, bool aggregate)
        {
            // A preceding aggregated control absorbs the file; anything else gets a new control
            // inserted before this one.
            if (aggregate && this.Previous is AggregatedCssControl)
            {
                this.Previous.Prepend(path, media, minify, aggregate);
            }
            else
            {
                this.Previous = JallavikCssControl.Create(path, media, minify, aggregate);
            }
        }

        /// <summary>
        /// Sets the path to the css file.
        /// </summary>
        /// <param name="fullpath">The css path to set.</param>
        public void SetPath(string fullpath)
        {
            // Replaces any existing href, because Attributes.Add overwrites a key that is already
            // present.
            this.Attributes.Add("href", fullpath);
        }

        /// <summary>
        /// Gets the <see cref="System.Web.UI.Control"/> to work with.
        /// </summary>
        /// <param name="control">The control to work with.</param>
        /// <returns>A <see cref="System.Web.UI.Control"/> instance.</returns>
        protected static Control GetHeader(Control control)
        {
            // During a callback the given control is used as the header instead of Page.Header.
            Control header = control.Page.IsCallback ? control : control.Page.Header;
            if (header == null && control.Parent is HtmlHead)
            {
                header = control.Parent;
            }

            return header;
        }

        /// <summary>
        /// Given a file path, a destination path, and a source timestamp, this function
        ///     reads the file, compresses it and then writes the contents to the destination file.
        /// </summary>
        /// <param name="item">An instance of the registration item class.</param>
        /// <param name="control">A page or control instance.</param>
        /// <param name="sourceFile">File system path to source CSS file.</param>
        /// <param name="destFile">File system path to destination CSS file.</param>
        /// <param name="sourceFileLastWriteTimeUtc">Source file timestamp in UTC</param>
        /// <returns></returns>
        private static string DoCssCompress(
            RegistrationItem item,
            Control control, 
            string sourceFile, 
            string destFile, 
            DateTime? sourceFileLastWriteTimeUtc = null)
        {
            var resultSourceFileContent = string.Empty;
            try
            {
                resultSourceFileContent = JallavikCssControl.ReadFileContent(sourceFile);

                // URL rewriting is skipped for empty content, but empty content is still
                // compressed and written.
                if (resultSourceFileContent.Length > 0)
                {
                    resultSourceFileContent = JallavikCssControl.FixUrlPaths(
                        resultSourceFileContent,
                        item.Path);
                }

                // The content has its url() paths rewritten before compression, so the written
                // minified file still resolves the images.
                resultSourceFileContent = RegistrationFactory.CreateCssCompressor().Compress(resultSourceFileContent);

                JallavikCssControl.WriteFileContent(destFile, resultSourceFileContent, sourceFileLastWriteTimeUtc);
            }
            catch (Exception ex)
            {
                ////Validations, caching, and error messages and logging should be done in CSS Resolver
                Css.Log(new RegistrationException(RegisterUtilities.GetCompressionErrorMessage(control, item, ex.Message), RegistrationException.Level.Warning));
            }

            return resultSourceFileContent;
        }

        /// <summary>
        /// Cache content and mark the css as AtKeyword if it has one.
        /// </summary>
        /// <param name="item"></param>
        /// <param name="cacheString"></param>
        private static void CacheContent(RegistrationItem item, string cacheString)
        {
            //// The regex that checks for an "@..." keyword that MUST go first, such as
            //// 1. @media                                For media queries
            //// 2. @import                               For importing stylesheets
            //// 3. @charset                              For specifying the character set
            //// 4. @font-face                            For specifying fonts
            //// 5. @page                                 For printing
            //// 6. @namespace                            For specifying an XML namespace
            bool hasAtKeyword = Regex.IsMatch(Regex.Replace(cacheString, @"/\*.*?\*/", string.Empty), @"@(import|media|charset|font-face|page|namespace)\b");
            item.Contents = cacheString;
            item.ReadDateTime = DateTime.UtcNow;
            item.HasAtKeyword = hasAtKeyword;
            RegisterUtilities.SetRegistrationItem(item);
        }

        /// <summary>
        /// Uses the provided key to cache the sourcefile content.
        /// </summary>
        /// <param name="control">Control to that will consume the cached css</param>
        /// <param name="id">Key to cache and retrieve the css.</param>
        /// <param name="minify">Should the css be minified before being cached.</param>
        /// <returns></returns>
        public static string CacheCss(Control control, string id, bool minify)
        {
            string resultSourceFileContent = string.Empty;
            RegistrationItem item = RegisterUtilities.GetRegistrationItem(id);
            // Cached contents are returned as they are, even when they were cached without
            // minification and minify is now true.
            if (item != null && item.Contents != null)
            {
                return item.Contents;
            }

            // With no registration item or no path, an empty string is returned and nothing is
            // cached.
            if (item != null && !string.IsNullOrEmpty(item.Path))
            {
                ICmsContextService service = ServiceFactory.CreateCmsContextService();
                Uri sourceFileUri = new Uri(service.MapPath(item.Path));

                try
                {
                    ////Do not minify 
                    if (!minify || !System.IO.File.Exists(sourceFileUri.LocalPath))
                    {
                        resultSourceFileContent = JallavikCssControl.ReadFileContent(sourceFileUri.AbsoluteUri);
                        CacheContent(item, resultSourceFileContent);                        
                        return resultSourceFileContent;
                    }

                    FileInfo srcFile = new FileInfo(sourceFileUri.LocalPath);

                    // Removes the extension from the name. For example, "site.min.css" becomes
                    // "site.min", which is then recognised as already minified.
                    string source = srcFile.Name.Replace(srcFile.Extension, "");
                    ////Do not minify if it's already minified
                    if (source.EndsWith(string.Format(".{0}", JallavikCssControl.SuffixMin)))
                    {
                        resultSourceFileContent = JallavikCssControl.ReadFileContent(sourceFileUri.AbsoluteUri);                        
                        CacheContent(item, resultSourceFileContent);
                        return resultSourceFileContent;
                    }

                    // Builds the sibling minified file name. For example, "C:\s\site.css" becomes
                    // "C:\s\site.min.css".
                    string minPath = string.Format("{0}\\{1}.{2}{3}", srcFile.DirectoryName, source, JallavikCssControl.SuffixMin, srcFile.Extension);
                    
                    if (System.IO.File.Exists(minPath))
                    {
                        FileInfo minFile = new FileInfo(minPath);
                        // Both branches compress again, so the minified file is rewritten on every
                        // cache miss whatever its timestamp.
                        if (srcFile.LastWriteTimeUtc != minFile.LastWriteTimeUtc)
                        {
                            ////If Min is exists but not updated, update the Min (time should be tracked since it could be Minified but on server restart the time isn't kept)
                            resultSourceFileContent = DoCssCompress(item, control, srcFile.FullName, minPath, srcFile.LastWriteTimeUtc);
                        }
                        else
                        {
                            resultSourceFileContent = DoCssCompress(item, control, srcFile.FullName, minPath, srcFile.LastWriteTimeUtc);
                        }
                    }
                    else
                    {
                        ////If the Min does not exist create it
                        resultSourceFileContent = DoCssCompress(item, control, srcFile.FullName, minPath);
                    }

                    CacheContent(item, resultSourceFileContent);
                }
                catch (Exception ex)
                {
                    if (ex is RegistrationException)
                    {
                        throw;
                    }

                    // Other exceptions are wrapped at Error level, so the resolver's public
                    // Register methods rethrow them.
                    throw new RegistrationException(ex.Message, RegistrationException.Level.Error);
                }
            }

            return resultSourceFileContent;
        }

        /// <summary>
        /// The css that is being cached, in this object, we need to ensure that all URL's are relative.
        /// </summary>
        /// <param name="css">Css content that is being cached</param>
        /// <param name="path">The source path to find URL's</param>
        /// <returns></returns>
        private static string FixUrlPaths(string css, string path)
        {
            ////If it's not a relative url path, the file that we're going to write css change the relative path so the url path will change
            Regex urlRegEx = new Regex("url\\((?<char>['\"])?(?<url>.*?)\\k<char>?\\)");
            MatchEvaluator evalutor = new MatchEvaluator(new UrlRegExEvaluator(path).MatchEvaluator);
            return urlRegEx.Replace(css, evalutor);
        }

        /// <summary>
        /// Renders the attributes and self-closes the tag.
        /// </summary>
        /// <param name="writer">Delivers text content to client.</param>
        protected override void RenderAttributes(HtmlTextWriter writer)
        {
            // A " /" is written after the attributes and RenderEndTag writes nothing, so the link
            // renders as a single self-closed tag.
            base.RenderAttributes(writer);

            ////Self-close the tag.
            writer.Write(" /");
        }

        /// <summary>
        /// Omits the rendering of an end tag.
        /// </summary>
        /// <param name="writer"></param>
        protected override void RenderEndTag(HtmlTextWriter writer)
        {
        }
    }
}
