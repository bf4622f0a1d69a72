using System;
using System.ComponentModel;
using System.Text;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;
using Jallavik.Cms.Framework.UI;
using Jallavik.Cms.Framework.UI.Controls.ZenteTo.Widgets;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo
{
    /// <summary>
    /// Abstract control that renders an iframe tag by hand. The tag always loads about:blank, and
    /// Src is applied by script once the page's scripts are ready.
    /// </summary>
    [ParseChildren(ChildrenAsProperties = false, DefaultProperty = "Src")]
    public abstract class IframeBase : Control
    {
        public IframeBase()
        {
            // Static mode keeps the id in the rendered tag and in the deferred script identical.
            ClientIDMode = ClientIDMode.Static;            
            // NotSet on each enum means its attribute is left out of the markup.
            ContentEditable = ContentEditableItem.NotSet;
            Sandbox = SandboxItem.NotSet;
            Dir = DirItem.NotSet;
            Draggable = DraggableItem.NotSet;
            Dropzone = DropzoneItem.NotSet;
        }

        #region global attributes
        
        /// <summary>
        /// A character that specifies a keyboard shortcut to focus this control.
        /// </summary>
        public string AccessKey { get; set; }
        
        
        /// <summary>
        /// A space-separated list of CSS classes that will affect this control in the rendered page.
        /// </summary>
        public string CssClass { get; set; }
        
        /// <summary>
        /// A value specifying whether the user can edit the contents of this control. The enum values are True, False and Inherit.
        /// Inherit will set content-editable to true.  Effects IE9+.
        /// </summary>
        public ContentEditableItem ContentEditable { get; set; }
        /// <summary>
        /// The lowercased member name is the attribute value, so Inherit renders as "inherit" and
        /// True as "true".
        /// </summary>
        public enum ContentEditableItem { Inherit, True, False, NotSet }
        
        /// <summary>
        /// A value indicating the ID of the iframe's context menu.
        /// If specified, this correlates to another element not described here.
        /// </summary>
        public string ContextMenu { get; set; }
        
        /// <summary>
        /// A value indicating the direction of the text of this control, if applicable.
        /// </summary>
        /*
         * ltr: Direction should be left-to-right. (Default)
         * rtl: Direction should be right-to-left. (Also, use this to force Western numbers in Arabic.)
         * auto: Direction should be automatically determined based on content.
         */
        public DirItem Dir { get; set; }
        /// <summary>
        /// Mapped explicitly in Render to "ltr", "rtl" or "auto", because the member names differ
        /// from the attribute values.
        /// </summary>
        public enum DirItem { LeftToRight, RightToLeft, Auto, NotSet }
        
        /// <summary>
        /// A value indicating the drag behavior of the element.
        /// </summary>
        public DraggableItem Draggable { get; set; }
        /// <summary>
        /// The lowercased member name is the attribute value, e.g. Auto gives "auto".
        /// </summary>
        public enum DraggableItem { NotSet, True, False, Auto }
        
        /// <summary>
        /// The drag and copy/move behavior of the control. This is only used if Draggable is set to true.
        /// </summary>
        public DropzoneItem Dropzone { get; set; }
        /// <summary>
        /// The lowercased member name is the attribute value, e.g. Copy gives "copy".
        /// </summary>
        public enum DropzoneItem { Copy, Move, Link, NotSet }
        
        /// <summary>
        /// Indicates that the element is not yet, or is no longer, relevant. 
        /// For example, it can be used to hide elements of the page that can’t be used until the login process has been completed. 
        /// The browser won’t render such elements. This is a Boolean attribute.
        /// </summary>
        public bool? Hidden { get; set; }
        
        /// <summary>
        /// Specifies the primary language for the element contents and for any of the element’s attributes that contain text.
        /// </summary>
        public string Lang { get; set; }
        
        
        /// <summary>
        /// Specifies whether the element represents an element whose contents are subject to spell checking and grammar checking. 
        /// This is a Boolean attribute. Note that Modernizr tests for support for this attribute (can_haz.spellcheck).
        /// </summary>
        public bool? Spellcheck { get; set; }
        
        /// <summary>
        /// This attribute contains CSS styling declarations to be applied to the element. 
        /// Note that it is recommended for CSS styling declarations to be in an external style sheet rather than an inline style attribute. 
        /// This attribute is provided for legacy support and for exceptional cases.
        /// </summary>
        public string Style { get; set; }
        
        /// <summary>
        /// This integer attribute specifies the element’s position in the tabbing order. 
        /// The tab order is an ordered list of elements for which the user agent provides 
        /// a means to reach directly. For example, in a graphical user agent this list may determine 
        /// the element which should gain focus when the user presses the tab key. 
        /// This attribute has no default value.
        /// </summary>
        /* 
         * Please note the default taborder of the browser will be determined by how the Elements are defined in the page.
         * If no tabindex is set, the default order will be determied by listing down the elements in the page. 
         * However, if tabindex is assigned to some of the elements, this will alter the default tab order. 
         * Elements that are assigned tabindex will be listed before others that are not assigned tabindex.
           https://bugs.eclipse.org/bugs/show_bug.cgi?id=283973 
         */
        public int Tabindex { get; set; }        
        
        /// <summary>
        /// This attribute offers advisory information for the element for which it is set. 
        /// Please see the Global attributes section for more details.
        /// </summary>
        public string Title { get; set; }
        #endregion
        /*=========================================*/
        #region field specific attributes
        
        /// <summary>
        /// Height of the iframe, in pixels.
        /// </summary>
        public int? Height { get; set; }
        
        /// <summary>
        /// A name or identified for the current iframe context.
        /// </summary>
        public string Name { get; set; }
        
        /// <summary>
        /// A value indicating whether the iframe should be treated as a new domain in some manner.
        /// If omitted, or if the value is NotSet, it is malformed, or all values  are specified, but the browser doesn't understand HTML5.
        /// an origin different from the rest of the page.
        /// </summary>
        /* This attribute sets the iframe up in a security context where scripts are disabled, links are 
         * prevented from targeting other browsing contexts, and form submission, plugins, and other features 
         * are disabled. A set of tokens can be used to lessen the restrictions imposed by the use of the sandbox 
         * attribute.
         */
        public SandboxItem Sandbox { get; set; }
        /// <summary>
        /// Each value maps to one sandbox token in Render, e.g. AllowForms gives "allow-forms";
        /// NotSet leaves the attribute out.
        /// </summary>
        public enum SandboxItem { NotSet, AllowForms, AllowSameOrigin, AllowScripts, AllowTopNavigation }
        
        /// <summary>
        /// A value indicating if the iframe should appear as part of the rest of the page.
        /// </summary>
        public bool? Seamless { get; set; }
        
        /// <summary>
        /// The starting URL to load for the iframe.
        /// </summary>
        public string Src { get; set; }
        
        /// <summary>
        /// A value to display within the iframe as an alternative to an external source (if provided).
        /// </summary>
        /* 
         * The srcdoc attribute to give an alternative to referring to a URL using the src attribute; 
           if the browser supports srcdoc, it will override the content referred to by src. 
           This way, content can be provided inline in the <iframe>.
         */
        public string SrcDoc { get; set; }
        
        /// <summary>
        /// Width of the iframe, in pixels.
        /// </summary>
        public int? Width { get; set; }
        #endregion
        /*=========================================*/
        #region PreRender, Render

        protected override void OnPreRender(EventArgs e)
        {
            // The deferred block below relies on $jallavik and the AfterJallavikReady event, so
            // the core script is registered first.
            Packages.JallavikCoreJS.Register(this, true);

            //deferred load
            StringBuilder script = new StringBuilder();
            // one() runs the handler only for the first AfterJallavikReady event.
            script.Append("$jallavik(document).one(\"AfterJallavikReady\", function(){");
            // For example, client id "frm" and Src "/a.aspx" give
            // $jallavik("#frm").prop("src","/a.aspx").
            script.Append("$jallavik(\"#" + ClientID + "\").prop(\"src\",\"" + Src + "\");");
            script.Append("});");
            Jallavik.Cms.Framework.UI.JavaScriptResolver.RegisterJavaScriptBlock(this, script.ToString(), false);

            base.OnPreRender(e);
        }
        
        protected override void Render(HtmlTextWriter writer)
        {
            // Attributes are written in a fixed order. Each is skipped when its string is null or
            // empty, its nullable has no value, or its enum is NotSet.
            writer.Write("<iframe id=\"" + ClientID + "\"");                        
            
            if (!String.IsNullOrEmpty(AccessKey))
                writer.Write(" accesskey=\"" + AccessKey + "\"");

            if (!String.IsNullOrEmpty(CssClass))
                writer.Write(" class=\"" + CssClass + "\"");

            if (ContentEditable != ContentEditableItem.NotSet)
                writer.Write(" contenteditable=\"" + Enum.GetName(typeof(ContentEditableItem), ContentEditable).ToLower() + "\"");

            if (!String.IsNullOrEmpty(ContextMenu))
                writer.Write(" contextmenu=\"" + ContextMenu + "\"");

            if (Dir != DirItem.NotSet)
                writer.Write(" dir=\"" + (Dir == DirItem.LeftToRight ? "ltr" : Dir == DirItem.RightToLeft ? "rtl" : "auto") + "\"");

            if (Draggable != DraggableItem.NotSet)
                writer.Write(" draggable=\"" + Enum.GetName(typeof(DraggableItem), Draggable).ToLower() + "\"");

            if (Dropzone != DropzoneItem.NotSet)
                writer.Write(" dropzone=\"" + Enum.GetName(typeof(DropzoneItem), Dropzone).ToLower() + "\"");

            // A bool? prints "True" or "False", which is lowercased to "true" or "false".
            if (Hidden == true)
                writer.Write(" hidden=\"" + Hidden.ToString().ToLower() + "\"");

            if (!String.IsNullOrEmpty(Lang))
                writer.Write(" lang=\"" + Lang + "\"");

            if (Spellcheck.HasValue)
                writer.Write(" spellcheck=\"" + Spellcheck.ToString().ToLower() + "\"");

            if (!String.IsNullOrEmpty(Style))
                writer.Write(" style=\"" + Style + "\"");

            if (!String.IsNullOrEmpty(Title))
                writer.Write(" title=\"" + Title + "\"");


            // For example, Height 300 renders height="300px"; Width is written the same way.
            if (Height.HasValue)
                writer.Write(" height=\"" + Height.ToString() + "px\"");

            if (!String.IsNullOrEmpty(Name))
                writer.Write(" name=\"" + Name + "\"");

            if (Sandbox != SandboxItem.NotSet)
            {                
                string val = String.Empty;
                switch (Sandbox)
                {
                    case SandboxItem.AllowForms:
                        val = "allow-forms";
                        break;
                    case SandboxItem.AllowSameOrigin:
                        val = "allow-same-origin";
                        break;
                    case SandboxItem.AllowScripts:
                        val = "allow-scripts";
                        break;
                    case SandboxItem.AllowTopNavigation:
                        val = "allow-top-navigation";
                        break;
                    default:
                        break;
                }
                writer.Write(" sandbox=" + "\"" + val + "\"");
            }

            if (Seamless == true)
                writer.Write(" seamless=" + "\"" + Seamless.ToString().ToLower() + "\"");
            

            // The tag itself always loads about:blank. The real Src arrives only through the
            // deferred script, so without AfterJallavikReady the frame stays blank.
            writer.Write(" src=\"about:blank\"");


            // Browsers that support srcdoc show its content in place of src.
            if (!String.IsNullOrEmpty(SrcDoc))
                writer.Write(" srcdoc=\"" + HttpUtility.HtmlAttributeEncode(SrcDoc) + "\"");

            if (Width.HasValue)
                writer.Write(" width=\"" + Width.ToString() + "px\"");


            writer.Write("></iframe>" + Environment.NewLine);
            
            // Any child controls render after the closing tag, outside the iframe.
            base.Render(writer);
        }




        #endregion
    }
}
