// Stand-in for the ContentDesigner rich-text editor control (Jallavik.ContentDesigner.dll, not in this
// repository and served by no registry). The editor's client side (its scripts, tools file and skins)
// is not rebuilt: the control renders a plain <textarea> holding Content and reads the posted value
// back into Content, so the controls that place it (content block, blog, forum, messaging) run.
// The other settings are kept for the page as the callers set them.
using System.Collections.Specialized;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;
using Jallavik.Telerik.WebControls;

namespace Jallavik.ContentDesigner
{
    public class ContentDesigner : WebControl, IPostBackDataHandler
    {
        public enum AccessibilityCheck { None, AA, AAA }

        public enum ToolbarVisibility { Default, Aligns }

        public string Content { get; set; } = string.Empty;
        public bool AllowScripts { get; set; }
        public bool CanModifyImg { get; set; }
        public bool EnableHtmlIndentation { get; set; }
        public bool LibraryAllowed { get; set; }
        public bool SaveInFile { get; set; }
        public bool ShowHtmlMode { get; set; }
        public bool ShowPreviewMode { get; set; }
        public bool ShowSubmitCancelButtons { get; set; }
        public bool ShowTemporaryMarkers { get; set; }
        public bool StripAbsoluteAnchorPaths { get; set; }
        public bool StripAbsoluteImagesPaths { get; set; }
        public string[] CssFiles { get; set; }
        public long FolderId { get; set; }
        public int ContentLanguage { get; set; }
        public int UserLanguage { get; set; }
        public string Language { get; set; }
        public string ScriptLocation { get; set; }
        public string ScriptResourceLocation { get; set; }
        public string Skin { get; set; }
        public string SkinsPath { get; set; }
        public string ToolsFile { get; set; }
        public string OnClientLoad { get; set; }
        public EditorStripFormattingOptions StripFormattingOnPaste { get; set; }
        public AccessibilityCheck AccessChecks { get; set; }
        public ToolbarVisibility ToolbarView { get; set; }

        protected override HtmlTextWriterTag TagKey
        {
            get { return HtmlTextWriterTag.Textarea; }
        }

        protected override void OnPreRender(System.EventArgs e)
        {
            base.OnPreRender(e);
            if (Page != null)
            {
                Page.RegisterRequiresPostBack(this);
            }
        }

        protected override void AddAttributesToRender(HtmlTextWriter writer)
        {
            writer.AddAttribute(HtmlTextWriterAttribute.Name, UniqueID);
            base.AddAttributesToRender(writer);
        }

        protected override void RenderContents(HtmlTextWriter writer)
        {
            writer.Write(HttpUtility.HtmlEncode(Content));
        }

        public bool LoadPostData(string postDataKey, NameValueCollection postCollection)
        {
            string posted = postCollection[postDataKey];
            if (posted == null || posted == Content)
            {
                return false;
            }
            Content = posted;
            return true;
        }

        public void RaisePostDataChangedEvent()
        {
        }
    }
}
