/*
 * Describes one link found in content, with optional details about the asset, content item, alias
 * or library entries it points to. It also splits its URL lazily into file name, folder, path and
 * query string. Setting FullLinkUrl clears the cached pieces. Each getter then fills them on first
 * use by calling GenerateLinkUrlMetadata, which makes only one attempt per URL. The cached pieces
 * are not data members; they are rebuilt from FullLinkUrl on demand.
 */
using System;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.Linq;
using System.Runtime.Serialization;
using System.Text;
using System.Web;

namespace Jallavik.FileSync.Common
{
    [Serializable]
    [DataContract]
    public class ContentDependencyLink : ICloneable
    {
        #region Members (8)

        // Private Members (8) 

        private string _fullLinkUrl;

        private string _fileName;

        private string _fileNameWithQueryString;

        private string _fullFolderName;

        private string _urlWithoutQueryString;

        private string _queryString;

        private NameValueCollection _queryStringLookUp = new NameValueCollection();

        /// <summary>
        /// Set once parsing has been attempted, whether or not it succeeded, so getters do not
        /// reparse on every call. Only ResetMetadata clears it.
        /// </summary>
        private bool _generatedLinkUrlMetadata;

        #endregion Members 

        #region cTor (1)

        // Constructors (1) 

        public ContentDependencyLink()
        {
            // These defaults apply only when the constructor runs. DataContractSerializer creates
            // objects without calling it, so members missing from the payload stay null.
            IsContentBlock = false;
            LibraryLinkDetails = new List<LibraryDetail>();
        }

        #endregion cTor 

        #region Properties (10)

        [DataMember]
        public string FullLinkUrl
        {
            get { return _fullLinkUrl; }
            set
            {
                // A non-empty URL is stored in lower case, so every derived piece, including
                // query-string keys and values, is lower case too. For example,
                // "/Images/Logo.PNG?W=10" is kept as "/images/logo.png?w=10".
                if (string.IsNullOrEmpty(value))
                    _fullLinkUrl = value;
                else
                    _fullLinkUrl = value.ToLower();
                
                // Clears the cached pieces so the next getter parses the new URL. Without this,
                // the getters would keep returning parts of the previous URL.
                ResetMetadata();
            }
        }

        [DataMember]
        public bool? IsContentBlock { get; set; }

        [DataMember]
        public AssetDetail AssetLinkDetail { get; set; }

        [DataMember]
        public ContentDetail ContentLinkDetail { get; set; }

        [DataMember]
        public AliasDetail AliasLinkDetail { get; set; }

        [DataMember]
        public List<LibraryDetail> LibraryLinkDetails { get; set; }

        [DataMember]
        public bool? IsRelativePath { get; set; }

        [DataMember]
        public FolderToSync? SpecialFolderType { get; set; }

        [DataMember]
        public string FolderName { get; set; }

        [DataMember]
        public ContentDetail ParentContent { get; set; } 

        #endregion Properties

        #region Methods (9) 

        // Public Methods (7) 

        public string GetFileName()
        {
            // Returns null for an empty URL without parsing. Otherwise it parses only while the
            // cached name is empty, and the once-only flag limits that to a single attempt.
            if (string.IsNullOrEmpty(FullLinkUrl))
                return null;

            if (string.IsNullOrEmpty(_fileName))
                GenerateLinkUrlMetadata();

            return _fileName;
        }

        public string GetFileNameWithQueryString()
        {
            if (string.IsNullOrEmpty(FullLinkUrl))
                return null;

            // One parse fills both name fields, so checking _fileName is enough to trigger it.
            if (string.IsNullOrEmpty(_fileName))
                GenerateLinkUrlMetadata();

            return _fileNameWithQueryString;
        }

        public string GetFullFolderName()
        {
            if (string.IsNullOrEmpty(FullLinkUrl))
                return null;

            if (string.IsNullOrEmpty(_fullFolderName))
                GenerateLinkUrlMetadata();

            return _fullFolderName;
        }

        public string GetUrlWithoutQueryString()
        {
            // There is no empty-URL guard here. GenerateLinkUrlMetadata itself logs a warning for
            // an empty URL and leaves the result null.
            if (string.IsNullOrEmpty(_urlWithoutQueryString))
                GenerateLinkUrlMetadata();

            return _urlWithoutQueryString;
        }

        public string GetQueryString()
        {
            // For a URL without "?", _queryString stays null, so this check passes on every call.
            // The flag makes the repeated parse call return at once.
            if (string.IsNullOrEmpty(_queryString))
                GenerateLinkUrlMetadata();

            return _queryString;
        }

        public NameValueCollection GetQueryStringLookUp()
        {
            // Returns the parsed query collection, or an empty collection when the URL has no
            // query string.
            if (string.IsNullOrEmpty(_queryString))
                GenerateLinkUrlMetadata();

            return _queryStringLookUp;
        }

        public object Clone()
        {
            // Shallow copy: the clone shares the lookup collection, the LibraryLinkDetails list
            // and the detail objects with the original. Setting FullLinkUrl on the clone gives it
            // a fresh lookup of its own.
            return MemberwiseClone();
        }

        // Private Methods (2) 

        private void ResetMetadata()
        {
            _generatedLinkUrlMetadata = false;
            _fileName = null;
            _fileNameWithQueryString = null;
            _queryString = null;
            _urlWithoutQueryString = null;
            _fullFolderName = null;
            // Creating a new collection, rather than clearing the old one, leaves unchanged any
            // collection returned by an earlier GetQueryStringLookUp call or shared with a clone.
            _queryStringLookUp = new NameValueCollection();
        }

        private void GenerateLinkUrlMetadata()
        {
            if (_generatedLinkUrlMetadata)
                return;

            try
            {
                // URLs containing "|" are rejected before Path is used. The finally block still
                // marks parsing as done, so such a URL gives null pieces until a new URL is set.
                if (string.IsNullOrEmpty(FullLinkUrl) || FullLinkUrl.IndexOf("|") > -1)
                {
                    ConsoleWriter.WriteLine("warning", string.Format("Invalid characters in file path: {0}", FullLinkUrl), 1, 148);
                    return;
                }

                try
                {
                    // Path.GetFileName takes the text after the last slash and keeps any query
                    // string, so "/uploadedimages/a/b.png?w=10" gives "b.png?w=10". Characters
                    // that Path treats as invalid throw ArgumentException, which is logged and
                    // ends parsing.
                    _fileNameWithQueryString = System.IO.Path.GetFileName(FullLinkUrl);
                }
                catch (ArgumentException ex)
                {
                    ConsoleWriter.WriteLine(ex);
                    ConsoleWriter.WriteLine("error", string.Format("Error trying to get file name from string: {0}", FullLinkUrl), 1, 159);
                    return;
                }

                if (FullLinkUrl.IndexOf("?") > -1)
                {
                    // Only the text before the first "?" and the text between the first and second
                    // "?" are used. For example, "/uploadedimages/a/b.png?w=10&h=5" gives path
                    // "/uploadedimages/a/b.png", file "b.png", folder "/uploadedimages/a/", query
                    // "w=10&h=5", and a lookup holding w=10 and h=5.
                    string[] splitUrl = FullLinkUrl.Split('?');
                    if (splitUrl.Length > 0)
                    {
                        _urlWithoutQueryString = splitUrl[0];

                        _fileName = System.IO.Path.GetFileName(_urlWithoutQueryString);
                        // The folder is the path with the file name removed, so it keeps its
                        // trailing slash. When the path ends in "/", the file name is empty and
                        // the folder stays null.
                        if (!string.IsNullOrEmpty(_fileName))
                            _fullFolderName = _urlWithoutQueryString.Replace(_fileName, "");
                    }

                    if (splitUrl.Length > 1)
                    {
                        _queryString = splitUrl[1];
                        // ParseQueryString URL-decodes the keys and values as UTF-8.
                        _queryStringLookUp = HttpUtility.ParseQueryString(_queryString, Encoding.UTF8);
                    }
                }
                else
                {
                    _urlWithoutQueryString = FullLinkUrl;

                    _fileName = System.IO.Path.GetFileName(_urlWithoutQueryString);
                    if (!string.IsNullOrEmpty(_fileName))
                        _fullFolderName = _urlWithoutQueryString.Replace(_fileName, "");
                }
            }
            finally
            {
                // Runs on every exit path, including the early returns and the caught exception.
                _generatedLinkUrlMetadata = true;
            }
        }
#endregion Methods
    }
}
