/*
 * Represents a script element that either references a file by src or carries inline code, and
 * builds chains of such elements in the page header. Create picks a plain, minified or aggregated
 * control, and Current finds the first or last script control in the header. Append and Prepend
 * either merge a path into a neighbouring aggregated control or insert a new control right after
 * or before this one through Next and Previous. AddCode gathers inline code, InnerText optionally
 * wraps it in a ready handler and Render surrounds it with protective comments. CacheJs resolves a
 * registered item's content, producing or reusing a minified copy beside the source, and stores it
 * on the item.
 */
namespace Jallavik.Cms.Framework.UI
{
    using System;
    using System.Collections.Generic;
    using System.IO;
    using System.Web;
    using System.Web.UI;
    using System.Web.UI.WebControls;

    using Jallavik.Cms.Framework.UI.Registration;    
    
    public class JallavikJsControl : JallavikRegistrationControl
    {
        /// <summary>
        /// Contains the next script control
        /// </summary>
        private JallavikJsControl _next;

        /// <summary>
        /// Neighbour found by the Previous getter or set by its setter. Once set it is not searched
        /// for again, even if the tree changes.
        /// </summary>
        private JallavikJsControl _previous;

        private string code;

        /// <summary>
        /// Keys already passed to AddCode; a repeated key adds no code. Null until the first
        /// AddCode call.
        /// </summary>
        private List<string> keys;

        /// <summary>
        /// Written before and after the inner text by Render. ChangeProtectiveComments replaces
        /// both, and the resolver sets them empty for the blocks it creates.
        /// </summary>
        private string openComment = Environment.NewLine + "<!--//--><![CDATA[//><!--";
        private string closeComment = "//--><!]]>";
        /// <summary>
        /// Extra lines written around the inner text, inside the protective comments; set by
        /// WrapCode and empty by default.
        /// </summary>
        private string openCode = "";
        private string closeCode = "";

        private bool isAjax = false;

        public JallavikJsControl()
            : base()
        {
            // Renders as a script element with type text/javascript; a src attribute is only added
            // by Create(path) or SetPath.
            TagName = "script";
            Attributes.Add("type", "text/javascript");
            code = string.Empty;
            // Code starts empty and IsJsBlock false, so a new control renders no inner text until
            // it is made a block and given code.
            Code = string.Empty;
            IsJsBlock = false;
        }

        /// <summary>
        /// Only when true does InnerText return the code; otherwise the element renders empty, as
        /// file references do.
        /// </summary>
        public bool IsJsBlock { get; set; }

        public bool JallavikReady { get; set; }

        /// <summary>
        /// Chooses the AJAX form of the ready wrapper; it has no effect unless JallavikReady is
        /// set.
        /// </summary>
        internal bool IsJsBlockAjax { get; set; }

        /// <summary>
        /// Gets or sets a string representing the text between the opening and closing tags.
        /// </summary>
        public override string InnerText
        {
            // For example, Code "a();" with JallavikReady true and IsJsBlockAjax false returns
            // "Jallavik.ready(function(event, eventName){", a newline, "a();", a newline and
            // "});".
            get
            {                
                string innerText = string.Empty;
                if (IsJsBlock)
                {
                    innerText = this.Code;
                    if (JallavikReady)
                    {
                        if (IsJsBlockAjax)
                        {
                            // In AJAX responses the code waits for the client's AfterJallavikReady
                            // event, firing once.
                            innerText = "$jallavik(document).one(\"AfterJallavikReady\", function(){" + Environment.NewLine + this.Code + Environment.NewLine + "});";
                        }
                        else
                        {
                            innerText = "Jallavik.ready(function(event, eventName){" + Environment.NewLine + this.Code + Environment.NewLine + "});";                                                        
                        }                        
                    }
                }                

                return innerText;
            }

            // Assignments are discarded; the text always comes from Code and the flags.
            set 
            {
                
            }
        }

        public string Code { get; set; }

        /// <summary>
        /// Requires a Parent, since both accessors index into Parent.Controls; the getter returns
        /// null when no script control follows.
        /// </summary>
        public JallavikJsControl Next 
        { 
            get
            {
                if (_next == null)
                {
                    // The search starts after this control's own index and matches any script
                    // control, including derived ones.
                    for (int i = Parent.Controls.IndexOf(this) + 1; i < Parent.Controls.Count; i++)
                    {
                        if (Parent.Controls[i] is JallavikJsControl)
                        {
                            _next = (JallavikJsControl)Parent.Controls[i];
                            break;
                        }
                    }
                }
                return _next;
            }
            set
            {
                // Inserts value just after this control and caches it. A second assignment inserts
                // the newer control between this one and the earlier one.
                Parent.Controls.AddAt(Parent.Controls.IndexOf(this) + 1, value);
                _next = value;
            }
        }

        public JallavikJsControl Previous 
        
        {
            get
            {
                if (_previous == null)
                {
                    // The search starts before this control's own index and matches any script
                    // control, including derived ones.
                    for (int i = Parent.Controls.IndexOf(this) - 1; i >= 0; i--)
                    {
                        if (Parent.Controls[i] is JallavikJsControl)
                        {
                            _previous = (JallavikJsControl)Parent.Controls[i];
                            break;
                        }
                    }
                }
                return _previous;
            }
            set
            {
                // Inserting at this control's own index pushes this control one place down, so
                // value ends up immediately before it.
                Parent.Controls.AddAt(Parent.Controls.IndexOf(this), value);
                _previous = value;
            }
        }

        protected override void OnPreRender(EventArgs e)
        {
            RegisterUtilities.IsAjax(this);
            base.OnPreRender(e);
        }

        /// <summary>
        /// Only the tags are written when InnerText is empty, which is every src-only control.
        /// Otherwise the lines are open comment, open code, inner text, close code and close
        /// comment, and empty values still produce blank lines.
        /// </summary>
        protected override void Render(HtmlTextWriter writer)
        {
            this.RenderBeginTag(writer);

            if (InnerText.Length > 0)
            {
                var jsOpenComment = isAjax ? string.Empty : this.openComment;
                var jsCloseComment = isAjax ? string.Empty : this.closeComment;

                writer.WriteLine(jsOpenComment);
                writer.WriteLine(this.openCode);
                writer.WriteLine(InnerText);
                writer.WriteLine(this.closeCode);
                writer.WriteLine(jsCloseComment);
            }

            this.RenderEndTag(writer);
        }
        
        /// <summary>
        /// Static Method to create an JallavikJsControl.
        /// </summary>
        /// <param name="path">The main path of the script to make directly connected in the HTML.</param>
        public static JallavikJsControl Create(string path)
        {
            // A plain file reference carries no code, so it renders as an empty script element
            // with src.
            JallavikJsControl control = new JallavikJsControl();
            control.Attributes.Add("src", path);
            return control;
        }

        /// <summary>
        /// Static Method to create an JallavikJsControl.
        /// </summary>
        /// <param name="path">The main path of the script to be processed.</param>
        /// <param name="minify">Minify the file.</param>
        /// <param name="aggregate">Aggregate the file.</param>
        public static JallavikJsControl Create(string path, bool minify, bool aggregate)
        {
            JallavikJsControl jallavikControl;
            // Aggregation takes precedence: with aggregate true, minify is passed on to the
            // aggregated control. Minify alone gives a minified control, and neither flag gives a
            // plain reference.
            if (aggregate)
            {
                jallavikControl = AggregatedJsControl.Create(path, minify);
            }
            else if (minify)
            {
                jallavikControl = MinifiedJsControl.Create(path);
            }
            else
            {
                // Just a single file.
                jallavikControl = Create(path);
            }
            return jallavikControl;
        }

        /// <summary>
        /// Retrieves the current script control.
        /// </summary>
        /// <param name="control">The script control.</param>
        /// <param name="prepend">Indicates whether to prepend to the current script control.</param>
        /// <returns>The current script control.</returns>
        public static JallavikJsControl Current(Control control, bool prepend = false)
        {
            // During a callback GetHeader returns the control itself, so the search then covers
            // that control's children instead of the page header.
            var header = GetHeader(control);
            JallavikJsControl jallavikControl = null;
            // Prepend takes the first script control, so new files go before all existing ones;
            // otherwise the last one is taken, so they go after. Returns null if there is none.
            if (prepend)
            {
                for (int i = 0; i < header.Controls.Count; i++)
                {
                    if (header.Controls[i] is JallavikJsControl)
                    {
                        jallavikControl = header.Controls[i] as JallavikJsControl;
                        break;
                    }
                }
            }
            else
            {
                for (int i = header.Controls.Count - 1; i >= 0; i--)
                {
                    if (header.Controls[i] is JallavikJsControl)
                    {
                        jallavikControl = header.Controls[i] as JallavikJsControl;
                        break;
                    }
                }
            }
            return jallavikControl;
        }

        /// <summary>
        /// Appends a <see cref="JallavikJsControl"/>.
        /// </summary>
        /// <param name="path">The path of the script.</param>
        /// <param name="minify">Minify the file.</param>
        /// <param name="aggregate">Aggregate the file.</param>
        public virtual void Append(string path, bool minify, bool aggregate)
        {
            // When an aggregated control directly follows this one, it receives the path through
            // its own Append instead of a new control being inserted.
            if (aggregate && Next is AggregatedJsControl)
            {
                Next.Append(path, minify, aggregate);
            }
            else if (!aggregate && minify)
            {
                Next = MinifiedJsControl.Create(path);
            }
            else
            {
                // Also reached with aggregate true and no aggregated neighbour; Create then builds
                // a new aggregated control.
                Next = Create(path, minify, aggregate);
            }
        }

        public virtual void Prepend(string path, bool minify, bool aggregate)
        {
            // Merges into an aggregated control that precedes when possible.
            if (aggregate && Previous is AggregatedJsControl)
            {
                // Mirrors Append toward the front: the path goes into a preceding aggregated
                // control when there is one.
                Previous.Prepend(path, minify, aggregate);
            }
            else if (!aggregate && minify)
            {
                Previous = MinifiedJsControl.Create(path);
            }
            else
            {
                Previous = Create(path, minify, aggregate);
            }
        }

        public void SetPath(string path)
        {
            Attributes.Add("src", path);
        }

        /// <summary>
        /// The first call with a key appends its code, and later calls with the same key are
        /// ignored whatever code they pass.
        /// </summary>
        public void AddCode(string key, string code)
        {
            if (keys == null)
            {
                keys = new List<string>();
                this.InnerText = "";
            }

            if (!keys.Contains(key))
            {
                keys.Add(key);
                Code += EnsureSemiColon(code);
            }
        }

        private string EnsureSemiColon(string code)
        {
            if (!String.IsNullOrEmpty(code))
            {
                // Each piece is trimmed and ends with exactly one semicolon, so pieces join
                // without separators. For example, "a();;" then "b()" give Code "a();b();". Null
                // or empty code is returned unchanged and adds nothing.
                code = code.Trim().TrimEnd(';') + ";";
            }
            return code;
        }

        /// <summary>
        /// Render writes these lines only when InnerText is non-empty.
        /// </summary>
        public void WrapCode(string OpenCode, string CloseCode)
        {
            this.openCode = OpenCode;
            this.closeCode = CloseCode;
        }

        public void ChangeProtectiveComments(string OpenComment, string CloseComment)
        {
            this.openComment = OpenComment;
            this.closeComment = CloseComment;
        }

        protected static Control GetHeader(Control control)
        {
            // During a callback the given control stands in for the header, since scripts are then
            // rendered from its children by RenderRegisteredJs.
            var header = control.Page.IsCallback ? control : control.Page.Header;

            // fix for JALLAVIK-9506 is place. As a sanity-check, this will cycle through control's parents until
            // the first one is an HtmlHead control, and then use that as this control's header. 
            if (header == null && control.Parent is System.Web.UI.HtmlControls.HtmlHead)
            {
                header = control.Parent;
            }

            return header;
        }

        /// <summary>
        /// Reads the source, compresses it, writes it to destFile and returns the compressed text.
        /// A failure is logged as a warning and returns the content reached so far: empty if the
        /// read failed, or the uncompressed source if compression failed.
        /// </summary>
        private static string DoJsCompress(RegistrationItem item, Control control, string sourceFile, string destFile, DateTime? sourceFileLastWriteTimeUtc = null)
        {
            string content = string.Empty;
            try
            {
                content = JallavikRegistrationControl.ReadFileContent(sourceFile);
                content = RegistrationFactory.CreateJavaScriptCompressor().Compress(content);
                // The source's write time is passed along; CacheJs treats a minified copy whose
                // write time differs from the source's as out of date.
                JallavikRegistrationControl.WriteFileContent(destFile, content, sourceFileLastWriteTimeUtc);
            }
            catch (Exception ex)
            {
                CssResolver.Log(new RegistrationException(
                    RegisterUtilities.GetCompressionErrorMessage(control, item, ex.Message)
                    , RegistrationException.Level.Warning));
            }
            return content;
        }
        /// <summary>
        /// Stores the content and the UTC read time on the item and saves it back, so the next
        /// CacheJs call for the same ID returns at once.
        /// </summary>
        private static void CacheContent(RegistrationItem item, string cacheString)
        {
            item.Contents = cacheString;
            item.ReadDateTime = DateTime.UtcNow;
            RegisterUtilities.SetRegistrationItem(item);
        }

        /// <summary>
        /// Returns cached content when the item already holds it, and an empty string when the ID
        /// has no item or the item has no path.
        /// </summary>
        public static string CacheJs(Control control, string id, bool minify)
        {
            string content = string.Empty;

            RegistrationItem item = RegisterUtilities.GetRegistrationItem(id);
            if (item != null && item.Contents != null)
            {
                return item.Contents;
            }

            // Test file path
            if ((item != null) && (!string.IsNullOrEmpty(item.Path)))
            {

                var cmsContextService = ServiceFactory.CreateCmsContextService();

                var absolutePath = new Uri(cmsContextService.MapPath(item.Path));
                try
                {
                    // We need to establish the existence of the path, for FileInfo to work properly.
                    if (!minify || !System.IO.File.Exists(absolutePath.LocalPath))
                    {
                        content = JallavikRegistrationControl.ReadFileContent(absolutePath.AbsoluteUri);
                        CacheContent(item, content);

                        return content;
                    }

                    FileInfo originalFile = new FileInfo(absolutePath.LocalPath);
                    // For example, "app.js" has extension ".js" and gives primaryName "app".
                    string primaryName = originalFile.Name.Replace(originalFile.Extension, "");
                          
                    // The path is already at the '.min' suffix - handle it an exit. 
                    if (primaryName.EndsWith(string.Format(".{0}", JallavikRegistrationControl.SuffixMin)))
                    {
                        content = JallavikRegistrationControl.ReadFileContent(absolutePath.AbsoluteUri);
                        CacheContent(item, content);
                        return content;
                    }
                    
                    // The minified copy sits beside the source, for example directory D and
                    // "app.js" give D\app.<SuffixMin>.js.
                    string filePath = string.Format(@"{0}\{1}.{2}{3}", originalFile.DirectoryName, primaryName, JallavikRegistrationControl.SuffixMin, originalFile.Extension);

                    if (System.IO.File.Exists(filePath))
                    {                        
                        FileInfo minifiedFile = new FileInfo(filePath);

                        // Any difference in write time, newer or older, triggers recompression;
                        // equal times mean the existing copy is reused.
                        if (originalFile.LastWriteTimeUtc != minifiedFile.LastWriteTimeUtc)
                        {
                            content = DoJsCompress(item, control, originalFile.FullName, filePath, originalFile.LastWriteTimeUtc);
                        }
                        else
                        {
                            content = JallavikRegistrationControl.ReadFileContent(filePath);
                        }
                    }
                    else
                    {
                        content = DoJsCompress(item, control, originalFile.FullName, filePath, originalFile.LastWriteTimeUtc);
                    }
                    // Whatever resulted is cached, including text from a compression failure that
                    // DoJsCompress has already logged.
                    CacheContent(item, content);
                }
                catch (Exception ex)
                {
                    // Registration errors pass through unchanged. Any other failure, such as in
                    // path mapping or file access, is rethrown as an Error-level
                    // RegistrationException with the same message.
                    if (ex is RegistrationException)
                    {
                        throw;
                    }
                    throw new RegistrationException(ex.Message, RegistrationException.Level.Error);
                }
            }            
            return content;
        }
    }
}
