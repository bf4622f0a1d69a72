namespace Jallavik.Cms.Framework.UI
{
    using System;
    using System.ComponentModel;
    using System.IO;
    using System.Net;
    using System.Text;
    using System.Web.UI;
    using System.Web.UI.HtmlControls;

    /// <summary>
    ///     Provides logic for registering an Jallavik component.
    /// </summary>
    [DefaultProperty("ID")]
    public abstract class JallavikRegistrationControl : HtmlGenericControl
    {
        /// <summary>
        ///     A suffix for the file path if minified.
        /// </summary>
        protected static string SuffixMin = "min";

        /// <summary>
        /// A random number used to break the browsers cache when not using build numbers.
        /// </summary>
        private static readonly Random random = new Random();

        /// <summary>
        ///     Initializes a new instance of the <see cref="JallavikRegistrationControl"/> class.
        /// </summary>
        protected JallavikRegistrationControl()
        {
            // View state and theming are turned off so the generated tags carry no state and are
            // not changed by page themes.
            this.EnableViewState = false;
            this.EnableTheming = false;
        }
        
        /// <summary>
        ///     Gets or sets the URL for the registration control.
        /// </summary>
        public string Url
        {
            get { return this.Attributes["src"]; }

            set { this.Attributes.Add("src", value); }
        }

        /// <summary>
        ///     Gets the unique identifier of the registration control, which is its ID.
        /// </summary>
        public override string UniqueID
        {
            // The unique id is the plain ID without any naming-container prefix, so the id set by
            // the caller is used as given.
            get { return this.ID; }
        }

        #region Public methods

        /// <summary>
        ///     Renders the registration control as an HTML text string.
        /// </summary>
        /// <returns>A text string describing the registration control HTML.</returns>
        public override string ToString()
        {
            // Renders through the normal Render path, so the string matches what the page would
            // output for this control.
            var sb = new StringBuilder();

            using (HtmlTextWriter h = new HtmlTextWriter(new StringWriter(sb)))
            {
                Render(h);
            }

            return sb.ToString();
        }

        /// <summary>
        /// Returns true while the url length stays below 2000 characters.
        /// </summary>
        public virtual bool IsURLLengthExceeded
        {
            get
            {
                // Despite its name, this returns true while the URL is shorter than 2000
                // characters; a null Url throws.
                return this.Url.Length < 2000;
            }
        }

        #endregion

        #region Protected methods

        private ILogService logService;

        /// <summary>
        /// Gets an instance of a log service. 
        /// </summary>
        protected ILogService LogService
        {
            get
            {
                if (logService == null)
                {
                    logService = RegistrationFactory.CreateLogService();
                }
                return logService;
            }
        }

        /// <summary>
        ///     Static method to return the control from the header.
        /// </summary>
        /// <param name="header">The page header control to search for the registration control in.</param>
        /// <returns></returns>
        protected static JallavikRegistrationControl GetControl(Control header)
        {
            JallavikRegistrationControl result = null;
            int markerIndex = JallavikRegistrationControl.GetMarkerIndex(header);
            // An index of 0 is treated as not found, so a marker at the first position of the
            // header never returns a control.
            if (markerIndex > 0)
            {
                result = header.Controls[markerIndex] as JallavikRegistrationControl;
            }
            return result;
        }

        /// <summary>
        ///     Gets the index to which a js file is registered. Creates a placeholder if not found.
        /// </summary>
        /// <param name="header">The header.</param>
        /// <returns>Index of the insertion point.</returns>
        public static int GetMarkerIndex(Control header)
        {
            int result = 0;
            // The marker id is prefixed with the header's UniqueID, so each header has its own
            // marker.
            LiteralControl marker = (LiteralControl)RegisterUtilities.FindControl(
                header, 
                header.UniqueID + "JallavikRegisteredJsMarker");

            if (marker != null)
            {
                result = marker.Parent.Controls.IndexOf(marker);
            }
            else
            {
                // With no marker yet, the insertion point moves past any leading title and meta
                // controls and stops at the first other control. For example, title, meta, link
                // gives an insertion point of 2.
                foreach (Control c in header.Controls)
                {
                    if (!(c is HtmlTitle) && !(c is HtmlMeta))
                    {
                        break;
                    }
                    else
                    {
                        result = header.Controls.IndexOf(c) + 1;
                    }
                }

                marker = new LiteralControl();
                marker.ID = header.UniqueID + "JallavikRegisteredJsMarker";
                // The new marker is inserted at the computed index, so later lookups find it there
                // and it stays after the title and meta tags.
                header.Controls.AddAt(result, marker);
            }

            return result;
        }

        /// <summary>
        /// Reads the whole content of the file at the given location.
        /// </summary>
        /// <param name="filePath">The path of the source file.</param>
        /// <returns>The file as a String.</returns>
        protected static string ReadFileContent(string filePath)
        {
            // The path is opened through a WebRequest, so it may be a file URI or an HTTP URL.
            using (WebResponse webResponse = WebRequest.Create(filePath).GetResponse())
            {
                using (StreamReader streamReader = new StreamReader(webResponse.GetResponseStream()))
                {
                    return streamReader.ReadToEnd();
                }
            }
        }

        /// <summary>
        /// Writes the content to the destination file and optionally sets its last write time.
        /// </summary>
        /// <param name="filePath">Destination file path.</param>
        /// <param name="content">The file content.</param>
        /// <param name="sourceFileLastWriteTimeUtc">Source file timestamp.</param>
        protected static void WriteFileContent(string filePath, string content, DateTime? sourceFileLastWriteTimeUtc = null)
        {
            // The file is written as UTF-8 before the timestamp is set, because writing it updates
            // the write time.
            System.IO.File.WriteAllText(filePath, content, Encoding.UTF8);

            if (sourceFileLastWriteTimeUtc.HasValue)
            {
                // Copying the source's write time lets CacheCss compare it with the source file's
                // time.
                System.IO.File.SetLastWriteTimeUtc(filePath, sourceFileLastWriteTimeUtc.Value);
            }
        }

        #endregion
    }
}
