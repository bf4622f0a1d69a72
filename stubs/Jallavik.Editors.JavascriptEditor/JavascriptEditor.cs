// Stand-in for the light script-driven HTML editor library (Jallavik.Editors.JavascriptEditor.dll,
// no part and no package registry holds it), with the members the blog controls call: a text area
// holding the HTML, its size, toolbar layout and HTML mode kept as settings; no script editor.
namespace Jallavik.Editors.JavascriptEditorControls
{
    using System.Web;
    using System.Web.UI;
    using System.Web.UI.WebControls;

    public class JavascriptEditor : WebControl, IPostBackDataHandler
    {
        public JavascriptEditor() : base(HtmlTextWriterTag.Textarea) { }

        public string Text
        {
            get { return (string)ViewState["Text"] ?? string.Empty; }
            set { ViewState["Text"] = value; }
        }

        public string ToolbarLayout { get; set; }
        public bool EnableHtmlMode { get; set; }

        protected override void AddAttributesToRender(HtmlTextWriter writer)
        {
            writer.AddAttribute(HtmlTextWriterAttribute.Name, UniqueID);
            base.AddAttributesToRender(writer);
        }

        protected override void RenderContents(HtmlTextWriter writer)
        {
            writer.Write(HttpUtility.HtmlEncode(Text));
        }

        public bool LoadPostData(string postDataKey, System.Collections.Specialized.NameValueCollection postCollection)
        {
            string posted = postCollection[postDataKey];
            if (posted == null || posted == Text) return false;
            Text = posted;
            return true;
        }

        public void RaisePostDataChangedEvent() { }
    }
}
