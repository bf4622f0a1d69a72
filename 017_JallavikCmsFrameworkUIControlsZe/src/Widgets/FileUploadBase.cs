using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Web.UI;
using Jallavik.Cms;
using Jallavik.Cms.Framework.UI.Controls.ZenteTo.Core;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo.Widgets
{
    /// <summary>
    /// Base for the file upload widget. It loads its markup template in Init, registers scripts and
    /// styles in PreRender, and raises FileUploadComplete on postback.
    /// </summary>
    [ParseChildren(false)]
    [PersistChildren(true)]
    [ToolboxData("<{0}:FileUpload runat=server></{0}:FileUpload>")]
    [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Naming", "CA1704:InternalNamesShouldBeSpelledCorrectly", MessageId = "Chunk")]
    public abstract class FileUploadBase : WidgetBase, IPostBackEventHandler, INamingContainer
    {
        private string _addMessage;
        private string _canceledMessage = null;
        private string _finishedMessage = null;
        private string _uploadingMessage = null;
        private string _scheme;
        private string _imageUrl;
        private string _mouseDownImageUrl;
        private string _mouseOverImageUrl;
        private double _buttonHeight;
        private double _buttonWidth;

        public Jallavik.Cms.Interfaces.Context.ICmsContextService CmsContextService { get; set; }

        /// <summary>
        /// A failure to create the service is swallowed. CmsContextService then stays null, so no
        /// template is loaded and resource messages and handler paths come back empty.
        /// </summary>
        protected FileUploadBase()
        {
            try
            {
                this.CmsContextService = ServiceFactory.CreateCmsContextService();
            }
            catch (Exception) { }

            this.UploadedFiles = new List<UploadedFile>();
        }

        public event EventHandler<FileUploadCompleteEventArgs> FileUploadComplete;

        /// <summary>
        /// Initializes the control
        /// </summary>
        /// <param name="e"></param>
        protected override void OnInit(EventArgs e)
        {
            // Without a context service, neither the template is added nor base.OnInit called.
            if (this.CmsContextService == null) 
            {
                return; 
            }

            // The template comes from the server template path plus "/ZenteTo/FileUpload.ascx".
            // The fixed ID "FileUpload" names it within this naming container.
            Control control = this.Page.LoadControl(this.CmsContextService.ServerControlTemplatePath + "/ZenteTo/FileUpload.ascx");
            control.ID = "FileUpload";
            this.Controls.Add(control);

            base.OnInit(e);
        }

        protected override void OnPreRender(EventArgs e)
        {
            // Assets are registered only for visible controls. DataBind runs here so template
            // bindings see the property values set up to PreRender.
            if (this.Visible)
            {
                Packages.JallavikCoreJS.Register(this);
                Packages.Jallavik.Namespace.Register(this);
                UI.JavaScript.Register(this, CmsContextService.UIPath + "/js/Jallavik/Controls/ZenteTo/Jallavik.Controls.ZenteTo.FileUpload.js");
                UI.Css.Register(this, CmsContextService.UIPath + "/css/Jallavik/Controls/zenteto-fileUpload.css");
                Packages.Microsoft.Silverlight.Register(this);
                this.DataBind();
            }

            base.OnPreRender(e);
        }

        protected override void Render(HtmlTextWriter writer)
        {
            // Throws unless the control sits inside a server-side form, which the postback needs.
            this.Page.VerifyRenderingInServerForm(this);

            base.Render(writer);
        }

        public bool UniqueNamingOff { get; set; }

        /// <summary>
        /// Reads a message text from a resource file
        /// </summary>
        /// <param name="resourceFileName">Name of the resource file</param>
        /// <param name="key">Resource object key</param>
        public string ReadValueFromResourceFile(string resourceFileName, string key)
        {
            string value = string.Empty;
            if (this.CmsContextService == null) 
            {
                return value; 
            }

            // The resx file is reread on every call. Any read error is swallowed and yields the
            // empty string; otherwise the first entry whose key equals key wins.
            try
            {
                System.Resources.ResXResourceReader rsxr = new System.Resources.ResXResourceReader(Page.Server.MapPath(this.CmsContextService.ServerControlTemplatePath + "/ZenteTo/App_LocalResources/" + resourceFileName));
                
                foreach (System.Collections.DictionaryEntry d in rsxr)
                {
                    if (d.Key.Equals(key))
                    {
                        value = d.Value.ToString();
                        break;
                    }
                }
            }
            catch (Exception)
            { }

            return value;
        }


        /// <summary>
        /// The message that is displayed when adding new file
        /// </summary>
        public string AddMessage
        {
            get
            {
                // A null or empty value falls back to the resource text, so assigning an empty
                // string does not clear the message. The lookup repeats on each read while the
                // resource yields empty.
                if (string.IsNullOrEmpty(_addMessage))
                {
                    _addMessage = ReadValueFromResourceFile("FileUpload.ascx.resx", "AddMessage");
                }

                return _addMessage;
            }

            set { _addMessage = value; }
        }

        /// <summary>
        /// Falls back to the "CanceledMessage" resource entry when null or empty, as AddMessage
        /// does.
        /// </summary>
        public string CanceledMessage
        {
            get
            {
                if (string.IsNullOrEmpty(_canceledMessage))
                {
                    _canceledMessage = ReadValueFromResourceFile("FileUpload.ascx.resx", "CanceledMessage");
                }

                return _canceledMessage;
            }

            set { _canceledMessage = value; }
        }

        /// <summary>
        /// Disable the validation on top of whether or not a file exists. This is obviously used
        /// in the case when a client would upload the files asynchronously.
        /// </summary>
        public bool TurnOffFileExistenceValidation { get; set; }

        /// <summary>
        /// The message that will be displayed when a file is successfully uploaded
        /// </summary>
        public string FinishedMessage
        {
            get
            {
                if (string.IsNullOrEmpty(_finishedMessage))
                {
                    _finishedMessage = ReadValueFromResourceFile("FileUpload.ascx.resx", "FinishedMessage");
                }

                return _finishedMessage;
            }

            set { _finishedMessage = value; }
        }

        /// <summary>
        /// The message that will be displayed during the upload process
        /// </summary>
        public string UploadingMessage
        {
            get
            {
                if (string.IsNullOrEmpty(_uploadingMessage))
                {
                    _uploadingMessage = ReadValueFromResourceFile("FileUpload.ascx.resx", "UploadingMessage");
                }

                return _uploadingMessage;
            }

            set { _uploadingMessage = value; }
        }

        /// <summary>
        /// Gets or sets a value indicating whether file upload is required
        /// </summary>
        public bool IsRequired { get; set; }

        /// <summary>
        /// Error message to display when no files are selected for upload
        /// </summary>
        public string ErrorMessage { get; set; }

        /// <summary>
        /// Gets or sets a value indicating whether multiple files can be uploaded
        /// </summary>
        public bool AllowMultipleFiles { get; set; }

        /// <summary>
        /// Gets or sets a value indicating maximum file size in KB
        /// </summary>
        public int MaxFileSizeKB { get; set; }

        /// <summary>
        /// Gets or sets a value indicating maximum number of files that can be uploaded
        /// </summary>
        public int MaxUploads { get; set; }

        /// <summary>
        /// Gets or sets pipe delimited file extensions filter for allowed file types e.g. jpg|gif|png|tiff
        /// </summary>
        public string FileTypeFilter { get; set; }

        /// <summary>
        /// Media chunk size in MB (silverlight uploader)
        /// </summary>
        public int ChunkSizeMB { get; set; }

        /// <summary>
        /// The directory to which to save the uploaded file.
        /// </summary>
        public string Path { get; set; }

        /// <summary>
        /// Empty without a context service. Otherwise it is built from UIPath; "/ui" gives
        /// "/ui/handlers/Jallavik/Controls/ZenteTo/FileUploadHandler.ashx".
        /// </summary>
        public string HandlerPath
        {
            get
            {
                if (this.CmsContextService == null) return string.Empty;
                return string.Format("{0}/handlers/Jallavik/Controls/ZenteTo/FileUploadHandler.ashx", this.CmsContextService.UIPath);
            }
        }

        public string DeleteHandlerPath
        {
            get
            {
                if (this.CmsContextService == null) return string.Empty;
                return string.Format("{0}/handlers/Jallavik/Controls/ZenteTo/DeleteFileUploadHandler.ashx", this.CmsContextService.UIPath);
            }
        }

        /// <summary>
        /// Gets or sets the fully qualified type name of the class that will perform processing on the uploaded files
        /// </summary>
        public string UploadedFileProcessorType { get; set; }

        public string Scheme
        {
            get
            {
                if (string.IsNullOrEmpty(_scheme))
                {
                    _scheme = "http://";
                }
                return _scheme;
            }
            set
            {
                _scheme = value;
            }
        }

        public string ImageUrl
        {
            get
            {
                // Null or empty falls back to a fixed path under "/FileUpload/"; the two image
                // URLs below behave the same way.
                if (string.IsNullOrEmpty(_imageUrl))
                {
                    _imageUrl = @"/FileUpload/fileUploadBrowse.png";
                }
                return _imageUrl;
            }
            set
            {
                _imageUrl = value;
            }
        }

        public string MouseDownImageUrl
        {
            get
            {
                if (string.IsNullOrEmpty(_mouseDownImageUrl))
                {
                    _mouseDownImageUrl = @"/FileUpload/fileUploadBrowseActive.png";
                }
                return _mouseDownImageUrl;
            }
            set
            {
                _mouseDownImageUrl = value;
            }
        }

        public string MouseOverImageUrl
        {
            get
            {
                if (string.IsNullOrEmpty(_mouseOverImageUrl))
                {
                    _mouseOverImageUrl = @"/FileUpload/fileUploadBrowseHover.png";
                }
                return _mouseOverImageUrl;
            }
            set
            {
                _mouseOverImageUrl = value;
            }
        }

        /// <summary>
        /// Gets or sets a list of UploadedFiles that were uploaded to the sandbox directory
        /// </summary>
        public List<UploadedFile> UploadedFiles { get; set; }

        public string RawFileNames
        {
            get
            {
                StringBuilder builder = new StringBuilder();
                this.UploadedFiles.ForEach(x => builder.Append(string.Format("FileName: {0},", x.FileName)));
                // Each file adds "FileName: x," and the final comma is removed; files a and b give
                // "FileName: a,FileName: b". No files gives an empty string.
                return builder.Length > 0 ? builder.ToString().Remove(builder.Length - 1, 1) : string.Empty;
            }
        }

        public string OriginalFileNames
        {
            get
            {
                StringBuilder builder = new StringBuilder();
                this.UploadedFiles.ForEach(x => builder.Append(string.Format("FileName: {0},", x.OriginalFileName)));
                return builder.Length > 0 ? builder.ToString().Remove(builder.Length - 1, 1) : string.Empty;
            }
        }

        public double ButtonHeight
        {
            get
            {
                // Zero means unset and becomes 36, so a height of 0 is never kept.
                if (_buttonHeight == 0)
                {
                    _buttonHeight = 36;
                }
                return this._buttonHeight;
            }
            set
            {
                _buttonHeight = value;
            }
        }

        public double ButtonWidth
        {
            get
            {
                // Zero means unset and becomes 90, so a width of 0 is never kept.
                if (_buttonWidth == 0)
                {
                    _buttonWidth = 90;
                }
                return this._buttonWidth;
            }
            set
            {
                _buttonWidth = value;
            }
        }

        /// <summary>
        /// Called on a postback aimed at this control. The event argument is passed on unchanged as
        /// the file name.
        /// </summary>
        public void RaisePostBackEvent(string eventArgument)
        {
            if (FileUploadComplete != null)
            {
                FileUploadComplete(this, new FileUploadCompleteEventArgs(eventArgument));
            }
        }
    }
}
