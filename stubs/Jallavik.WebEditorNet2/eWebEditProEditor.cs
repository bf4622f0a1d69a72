// Stand-in for the browser-plug-in HTML editor's server control (Jallavik.WebEditorNet2.dll, no
// part and no package registry holds it), with the members 013's HtmlEditor builds on: the HTML
// text, the editor's install path, configuration and locale files, style sheet, preferred editor
// type and script settings kept as settings; it renders the HTML in a plain text area posted back under its name.
namespace Jallavik.WebEditorNet2
{
    using System.Web;
    using System.Web.UI;
    using System.Web.UI.WebControls;

    public class eWebEditProEditor : WebControl, IPostBackDataHandler
    {
        public eWebEditProEditor() : base(HtmlTextWriterTag.Textarea) { }

        public virtual string Text
        {
            get { return (string)ViewState["Text"] ?? string.Empty; }
            set { ViewState["Text"] = value; }
        }

        public virtual string PreferredType { get; set; } = string.Empty;
        public string Path { get; set; } = string.Empty;
        public string Config { get; set; } = string.Empty;
        public string XmlInfo { get; set; } = string.Empty;
        public string Locale { get; set; } = string.Empty;
        public string StyleSheet { get; set; } = string.Empty;
        public string BaseURL { get; set; } = string.Empty;
        public string JavaScriptMainInclude { get; set; } = string.Empty;
        public int MaxSegmentSize { get; set; }
        public bool RenderContainer { get; set; } = true;
        public bool CallParametersReset { get; set; } = true;
        public bool PassiveDesignRender { get; set; }

        /// <summary>The editor's licence key from the page; none is held here, so it is empty.</summary>
        public string License { get; set; } = string.Empty;

        /// <summary>Starts a new string rendering of the page's editors (nothing to reset here).</summary>
        public void ResetStringRender() { }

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
