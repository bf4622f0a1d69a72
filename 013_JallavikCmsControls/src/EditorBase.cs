/*
 * Holds the settings shared by lightweight editor user controls: toolbar configuration, content
 * and folder IDs, content, languages, stylesheet, and the HTML-encoding and script flags. The full
 * constructor copies each argument into its property, while the parameterless one leaves them at
 * their defaults. Content never returns null, and CheckVisibility starts as true with either
 * constructor.
 */
using System;
using System.Web.UI;

namespace Jallavik.Cms.Controls 
{   
    /// <summary>
    /// This is the base class for the light weight editors.  
    /// This holds values that all of them need.
    /// </summary>
    [Serializable()]
    public class EditorBase : UserControl
    { 
        /// <summary>
        /// Backing value for Content. It may hold null after an assignment, which the getter hides.
        /// </summary>
        string _content = string.Empty;
        bool _checkVisibility = true;

        public EditorBase() { }
        
        public EditorBase(
            string toolbarConfig,
            long contentId,  
            long folderId,  
            string content, 
            int userLanguage, 
            int contentLanguage, 
            int defaultContentLanguage, 
            string styleSheet, 
            bool htmlEncoded, 
            bool allowScripts)
	    {
            this.ToolbarConfig = toolbarConfig;
            this.ContentId = contentId;
            this.FolderId = folderId;
            this.Content = content;
            this.UserLanguage = userLanguage;
            this.ContentLanguage = contentLanguage;
            this.DefaultContentLanguage = defaultContentLanguage;
            this.Stylesheet = styleSheet;
            this.HtmlEncoded = htmlEncoded;
            this.AllowScripts = allowScripts; 
            // Matches the field's initial value, so both constructors start with CheckVisibility
            // true.
            this.CheckVisibility = true;
        }
       
        public string ToolbarConfig { get; set; }
     
        public long ContentId { get; set; }

        public long FolderId { get; set; }

        public string Content
        {
            get
            {
                // Null and empty both come back as string.Empty, so callers can use the result
                // without a null check.
                if (!string.IsNullOrEmpty(_content))
                {
                    return _content;
                }
                else
                {
                    return string.Empty;
                }
            }
            set
            {
                _content = value;
            }
        }

        public int UserLanguage { get; set; }

        public int ContentLanguage { get; set; }

        public int DefaultContentLanguage { get; set; }

        public string Stylesheet { get; set; }

        public bool HtmlEncoded { get; set; }

        public bool AllowScripts { get; set; }

        public bool CheckVisibility
        {
            get { return _checkVisibility; }
            set { _checkVisibility = value; }
        }
    }
}
