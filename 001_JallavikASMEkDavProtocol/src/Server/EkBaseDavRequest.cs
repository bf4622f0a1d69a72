/*
 * Abstract request the core works from. Subclasses supply the raw HTTP parts: method, URL,
 * headers, body stream, content type, encoding, length and application path. This base class
 * parses lock tokens from the If header and carries CMS context values that callers set later. The
 * ids start at -1, IsImage at 0, OverrideExtension empty, and ContentLanguage at the
 * ek_DefaultContentLanguage application setting.
 */
using System;
using System.Collections.Specialized;
using System.Text;
using System.IO;
using System.Configuration;

namespace Jallavik.ASM.EkDavProtocol.Server
{
    public abstract class EkBaseDavRequest
    {
        public abstract string ApplicationPath {
            get;
        }

        public abstract Encoding ContentEncoding {
            get;
        }

        public abstract long ContentLength {
            get;
        }

        public abstract string ContentType {
            get;
        }

        public abstract NameValueCollection Headers {
            get;
        }

        public abstract string HttpMethod {
            get;
        }

        public abstract Stream InputStream {
            get;
        }

        public abstract Uri Url {
            get;
        }

        /// <summary>
        /// Walks the If header group by group: find '(', then the next '&lt;', then the '&gt;'
        /// after it, keeping the text between the first ':' and that '&gt;'. Only the first
        /// &lt;...&gt; in each group is taken, so (&lt;urn:x&gt;) (&lt;urn:y&gt;) yields x and y. A
        /// '&lt;' without a closing '&gt;' makes Substring throw; the catch skips it and scanning
        /// resumes from there. A missing If header yields an empty collection.
        /// </summary>
        public StringCollection ClientLockTokens
        {
            get
            {
                StringCollection tokens = new StringCollection();

                string ifStr = Headers["If"];
                if (ifStr == null)
                    return tokens;

                int pos = 0;
                do
                {
                    // Extract next lock-token from list
                    pos = ifStr.IndexOf('(', pos);
                    if (pos == -1)
                        return tokens;

                    pos = ifStr.IndexOf('<', pos + 1);
                    if (pos == -1)
                        return tokens;
                    int idx = ifStr.IndexOf('>', pos + 1);
                    string token;
                    try
                    {
                        token = HeaderValue(ifStr.Substring(pos, idx - pos + 1));
                    } catch
                    { continue; }

                    tokens.Add(token);
                    pos = ifStr.IndexOf(')', idx + 1);
                    if (pos == -1)
                        return tokens;
                    pos++;
                } while (true);
            }
        }

        /// <summary>
        /// Returns the text after the first ':' up to the first '&gt;', or to the end when there is
        /// no '&gt;'; "&lt;urn:x&gt;" gives "x".
        /// </summary>
        internal static string HeaderValue(string header)
        {
            int beginIndex = header.IndexOf(':');
            int endIndex = header.IndexOf('>');

            return (endIndex == -1) ? header.Substring(beginIndex + 1) :
                                      header.Substring(beginIndex + 1, endIndex - beginIndex - 1);
        }

        private long _user_id = -1;
        private int _login_id = -1;
        /// <summary>
        /// Read when the object is created: a missing setting gives 0 through Convert.ToInt32, and
        /// a non-numeric one throws FormatException.
        /// </summary>
        private int _content_language = Convert.ToInt32(ConfigurationManager.AppSettings["ek_DefaultContentLanguage"]);
        private long _taxonomy_id = -1;
        private long _content_id = -1;
        private int _isImage = 0;
        private string _overrideExtension = "";

        public long UserId
        {
            get { return _user_id; }
            set { _user_id = value; }
        }

        public int LoginId
        {
            get { return _login_id; }
            set { _login_id = value; }
        }

        public int ContentLanguage
        {
            get { return _content_language; }
            set { _content_language = value; }
        }

        public Int64 TaxonomyId
        {
            get { return _taxonomy_id; }
            set { _taxonomy_id = value; }
        }

        public Int64 ContentId
        {
            get { return _content_id; }
            set { _content_id = value; }
        }

        public int IsImage
        {
            get { return _isImage; }
            set { _isImage = value; }
        }

        public string OverrideExtension
        {
            get { return _overrideExtension; }
            set { _overrideExtension = value; }
        }
    }
}
