/*
 * Loads template markup files for the CMS web controls and splits each one into a bubble format, a
 * content format and one view per <ekoutput> block; the file also holds a designer editor for
 * picking a taxonomy id. ReadMarkup is the entry point. It splits a query string off the path,
 * lets ReadAllOutParam resolve the template file and the parameter configuration file, has Parse
 * turn the template into a MarkupData, and then fills [$UrlParam...] tokens from the request.
 * Parse and ReadAllParam share the Cache class, keyed by file path. Parse hands back a clone, so
 * later changes to the returned object do not reach the cached copy. Parameter names listed for a
 * control type in the configuration file are rewritten to {0}, {1} and so on, in list order.
 */
namespace Jallavik.Cms.Controls
{
    using System;
    using System.Text.RegularExpressions;
    using System.Web;
    using System.Configuration;
    using System.Collections.Specialized;
    using System.IO;
    using System.Xml;
    using System.Xml.Serialization;
    using System.CodeDom.Compiler;
    
    
    /// <summary>
    /// Holds no instance state; the regex fields are built once and shared by every call.
    /// </summary>
    [Serializable()]
    internal static class Markup
    {
        /// <summary>
        /// A lazy match across CRLF pairs: '.' does not match a newline, so the alternation lets a
        /// comment span lines, and *? stops at the first closing marker.
        /// </summary>
        private static System.Text.RegularExpressions.Regex _comments = new System.Text.RegularExpressions.Regex("<!--(.|\r\n)*?-->");
        /// <summary>
        /// Only CRLF pairs are removed; a lone LF stays in the text.
        /// </summary>
        private static System.Text.RegularExpressions.Regex _newline = new System.Text.RegularExpressions.Regex("\r\n");
        /// <summary>
        /// Matches a whole &lt;ekoutput ...&gt; opening tag with its attributes; ReadAttribute
        /// later reads the mode from the match text.
        /// </summary>
        private static System.Text.RegularExpressions.Regex _beginoutput = new System.Text.RegularExpressions.Regex("<ekoutput(.|\r\n)*?>");
        private static System.Text.RegularExpressions.Regex _endoutput = new System.Text.RegularExpressions.Regex("</ekoutput>");
        private static System.Text.RegularExpressions.Regex _eklabel = new System.Text.RegularExpressions.Regex("<eklabel>|</eklabel>");
        
        /// <summary>
        /// Replaces every [$param.KEY] token in text with that key's value, for each key in param;
        /// a null or empty collection leaves text unchanged. For a key holding several values, the
        /// indexer returns them joined with commas, as NameValueCollection does. Example: key id
        /// with value 5 turns "a[$param.id]" into "a5".
        /// </summary>
        internal static void ApplyParam(ref string text, System.Collections.Specialized.NameValueCollection param)
        {
            if (param != null)
            {
                if (param.Count > 0)
                {
                    for (int i = 0; i < param.Count; i++)
                    {
                        // Used as a plain string in Replace, not as a regex pattern, so the
                        // brackets and dot match literally.
                        string regexCheck = "[$param." + param.Keys[i] + "]";
                        text = text.Replace(regexCheck, param[i]);
                    }
                }
            }
        }
        
        /// <summary>
        /// Returns the parsed template for path, with any query part kept as CustomParams and
        /// [$UrlParam...] tokens filled from HttpParam, or from the current request when HttpParam
        /// is null. Example: "~/t.ekml?a=1&amp;b=2" reads ~/t.ekml and gives CustomParams a=1 and
        /// b=2.
        /// </summary>
        internal static MarkupData ReadMarkup(string path, string type, System.Web.UI.Page page, System.Collections.Specialized.NameValueCollection HttpParam)
        {
            NameValueCollection customParams = null;
            // Only a "?" after the first character splits the path; a leading "?" leaves it whole.
            if (path.IndexOf("?") > 0)
            {
                string tempPath = path;
                path = tempPath.Substring(0, (tempPath.IndexOf("?")));
                // Removing path plus "?" leaves just the query text for ParseQueryString.
                customParams = System.Web.HttpUtility.ParseQueryString(tempPath.Replace((path + "?"), string.Empty));
            }

            MarkupData markupdata = new MarkupData();
            string filepath = "";
            string parampath = "";
            MarkupParam[] paramlist = null;
            // Resolves both physical paths and loads the parameter lists; at run time it throws
            // IOException when a named template file does not exist.
            ReadAllOutParam(page, type, path, out filepath, out parampath, out paramlist);
            // ReadParam picks the parameter names for this control type, and Parse turns them into
            // numbered placeholders.
            markupdata = Parse(filepath, type, ReadParam(paramlist, type));
            markupdata.CustomParams = customParams;
            return ReplaceUrlParam(markupdata, HttpParam);
        }
        
        /// <summary>
        /// Empties the content between the index-th (zero-based) opening tag and the index-th
        /// closing tag, keeping both tags. Example: "&lt;a&gt;x&lt;/a&gt;" with tagname a and index
        /// 0 gives start 0, end 4 and open length 3, so Remove(3, 1) leaves "&lt;a&gt;&lt;/a&gt;".
        /// tagname is placed inside a regex pattern, so it is read as pattern text.
        /// </summary>
        internal static string RemoveTag(string value, string tagname, int index)
        {
            MatchCollection coll_taglabel_open = Regex.Matches(value, "<" + tagname + ">");
            MatchCollection coll_taglabel_close = Regex.Matches(value, "</" + tagname + ">");
            
            if ((coll_taglabel_open.Count >= index) && (coll_taglabel_close.Count >= index))
            {
                int index_startoftag = coll_taglabel_open[index].Index;
                int index_endoftag = coll_taglabel_close[index].Index;
                int index_tagclose_length = tagname.Length + 3;
                int index_tagopen_length = tagname.Length + 2;
                
                // When the closing tag comes before the opening tag, the count is negative and
                // Remove throws; the empty catch then returns value unchanged.
                try
                {
                    value = value.Remove(index_startoftag + index_tagopen_length, index_endoftag - index_startoftag - index_tagopen_length);
                }
                catch
                {}
            }
            return value;
        }
        /// <summary>
        /// Drops every &lt;eklabel&gt; and &lt;/eklabel&gt; tag but keeps the text between them.
        /// </summary>
        internal static string RemoveLabel(string value)
        {
            return _eklabel.Replace(value, string.Empty);
        }

        /// <summary>
        /// Returns the first view whose ViewMode equals viewid, ignoring case. With no match it
        /// returns a new MarkupViewData whose fields are all null, never null itself. viewdata must
        /// not be null.
        /// </summary>
        internal static MarkupViewData GetMarkupView(MarkupViewData[] viewdata, string viewid)
        {
            MarkupViewData markupview = new MarkupViewData();
            for (int i = 0; i < viewdata.Length; i++)
            {
                if (String.Compare(viewdata[i].ViewMode, viewid, true) == 0)
                {
                    markupview = viewdata[i];
                    break;
                }
            }
            return markupview;
        }
        
        /// <summary>
        /// Returns the inner text of the first tagname element and, through ref, replaces that
        /// whole element in value with a [$tagname] placeholder. Example: "x&lt;a&gt;hi&lt;/a&gt;y"
        /// gives start 1, end 6 and open length 3, so the result is "hi" and value becomes
        /// "x[$a]y". When the range check fails, the result is "" and value is unchanged; the catch
        /// keeps exceptions inside.
        /// </summary>
        internal static string ReadTag(ref string value, string tagname)
        {
            string result = "";
            int start = value.IndexOf("<" + tagname + ">");
            int end = value.IndexOf("</" + tagname + ">");
            int open_tag_length = tagname.Length + 2;
            int close_tag_length = tagname.Length + 3;
            
            try
            {
                if ((0<=start+open_tag_length) && (start+open_tag_length<value.Length) && (0<=end-start-open_tag_length) && (end-start-open_tag_length<value.Length))
                {
                    result = value.Substring((start + open_tag_length), (end - start - open_tag_length));
                    // end - start + close_tag_length spans from the opening tag through the
                    // closing tag, and the placeholder goes in at the same start position.
                    value = value.Remove(start, (end - start + close_tag_length)).Insert(start, "[$" + tagname + "]");
                }
            }
            catch
            { }
            return result;
        }
        
        /// <summary>
        /// At design time the formats are returned with their [$UrlParam...] tokens untouched.
        /// </summary>
        internal static MarkupData ReplaceUrlParam(MarkupData markupdata, System.Collections.Specialized.NameValueCollection HttpParam)
        {
            if (!(DesignTime))
            {
                markupdata.BubbleFormat = GetUrlParam(markupdata.BubbleFormat, HttpParam);
                markupdata.ContentFormat = GetUrlParam(markupdata.ContentFormat, HttpParam);
                // View is null when the template had no <ekoutput> blocks, and this loop is then
                // skipped.
                for (int i = 0; markupdata.View != null && i < markupdata.View.Length; i++)
                {
                    markupdata.View[i].Repeater = GetUrlParam(markupdata.View[i].Repeater, HttpParam);
                    markupdata.View[i].OuterHtml = GetUrlParam(markupdata.View[i].OuterHtml, HttpParam);
                }
            }
            return markupdata;
        }
        
        /// <summary>
        /// Replaces each [$UrlEncode('text')] token with text encoded by
        /// HttpUtility.UrlEncodeUnicode. The loop starts 13 characters after the token start, the
        /// length of "[$UrlEncode('", and collects characters until the closing "')]".
        /// string.Replace swaps every identical token at once, and the recursive call then handles
        /// the next different token until none is left.
        /// </summary>
        internal static string UrlEncode(string html)
        {
            string try_html = "";
            string lookupkey = "[$UrlEncode('";
            int index = html.IndexOf(lookupkey);
            if ((index != -1))
            {
                for (int i = (index + 13); (i < html.Length); i++)
                {
                    lookupkey = (lookupkey + html[i].ToString());
                    // A quote ends the text only when ")]" follows it directly, so quotes inside
                    // the text are kept.
                    if (html[i] == char.Parse("'") && html[i+1] == char.Parse(")") && html[i+2] == char.Parse("]"))
                    {
                        lookupkey = (lookupkey + html[i+1].ToString());
                        lookupkey = (lookupkey + html[i+2].ToString());
                        break;
                    }
                    try_html = (try_html + html[i].ToString());
                }
                html = html.Replace(lookupkey, System.Web.HttpUtility.UrlEncodeUnicode(try_html));
                html = UrlEncode(html);
            }
            return html;
        }
        
        /// <summary>
        /// Strips every opening and closing tagname tag and keeps the content between them, unlike
        /// RemoveTag, which keeps the tags and drops the content.
        /// </summary>
        internal static string ReplaceTag(string source, string tag)
        {
            return source.Replace(("<" + tag + ">"), string.Empty).Replace(("</" + tag + ">"), string.Empty);
        }
        
        /// <summary>
        /// Replaces each [$UrlParam...] token with the HTML-encoded request value for the key
        /// written inside it. Scanning starts 10 characters after the token start, the length of
        /// "[$UrlParam". Example: "[$UrlParam('id')]" keeps only i and d, so the key is "id".
        /// </summary>
        private static string GetUrlParam(string html, System.Collections.Specialized.NameValueCollection HttpParam)
        {
            
            string try_html = "";
            string lookupkey = "[$UrlParam";
            int index = html.IndexOf(lookupkey);
            if ((index != -1))
            {
                for (int i = (index + 10); (i < html.Length); i++)
                {
                    lookupkey = (lookupkey + html[i].ToString());
                    if (html[i] == char.Parse("]"))
                    {
                        break;
                    }
                    // Brackets and quotes are dropped from the key. Commas and underscores also
                    // count as punctuation to char.IsPunctuation, and these extra tests keep them.
                    if (!char.IsPunctuation(html, i) || html[i] == char.Parse(",") || html[i] == char.Parse("_"))
                    {
                        try_html = (try_html + html[i].ToString());
                    }
                }
                // The query value is HTML-encoded before it goes into the markup. A missing key
                // becomes an empty string, not null.
                // This recursion ends because each pass continues only with the text after the
                // token it found, so inserted values are not parsed again. If a token has no
                // closing "]", lookupkey runs to the end of the text, so that pass consumes it too.
                html = html.Substring(0, index) + System.Web.HttpUtility.HtmlEncode(ReadQueryString(try_html, HttpParam)) + GetUrlParam(html.Substring(index + lookupkey.Length), HttpParam);
            }
            return html;
        }
        
        /// <summary>
        /// With HttpParam null, the key is looked up in Request.Params of the current request,
        /// which covers the query string, form, cookies and server variables. A null result becomes
        /// "".
        /// </summary>
        private static string ReadQueryString(string key, System.Collections.Specialized.NameValueCollection HttpParam)
        {
            string value = "";
            if ((HttpParam != null))
            {
                value = HttpParam[key];
            }
            else
            {
                value = System.Web.HttpContext.Current.Request.Params[key];
            }
            if ((value != null))
            {
                return value;
            }
            else
            {
                return "";
            }
        }
        
        /// <summary>
        /// Resolves the template file path and the parameter configuration path, then loads the
        /// parameter lists from the configuration file. At design time it maps project URLs through
        /// the designer's IWebApplication service and leaves filepath empty when the project item
        /// is not found; at run time it uses MapPath. For type directory with no path, both
        /// branches fall back to taxonomy.ekml, first under ~/workarea/template and then under
        /// template.
        /// </summary>
        private static void ReadAllOutParam(System.Web.UI.Page page, string type, string path, out string filepath, out string parampath, out MarkupParam[] paramlist)
        {
            filepath = "";
            parampath = "";
            paramlist = null;
            if ((DesignTime))
            {
                if ((page != null))
                {
                    if ((!(page.Site == null)))
                    {
                        if (page.Site.DesignMode == true)
                        {
                            System.Web.UI.Design.IWebApplication webapp = ((System.Web.UI.Design.IWebApplication)(page.Site.GetService(typeof(System.Web.UI.Design.IWebApplication))));
                            if ((webapp != null))
                            {
                                System.Web.UI.Design.IProjectItem item = null;
                                if ((type.ToLower() == "directory"))
                                {
                                    if((!string.IsNullOrEmpty(path)))
                                    {
                                        item = webapp.GetProjectItemFromUrl(path);
                                    }
                                    else
                                    {
                                        item = webapp.GetProjectItemFromUrl("~/workarea/template/taxonomy/taxonomy.ekml");
                                        if(item == null)
                                            item = webapp.GetProjectItemFromUrl("~/template/taxonomy/taxonomy.ekml");
                                    }
                                }
                                else
                                {
                                    item = webapp.GetProjectItemFromUrl(path);
                                }
                                if ((item != null))
                                {
                                    filepath = item.PhysicalPath;
                                }
                                // The configuration file is looked up under ~/workarea/template
                                // first, then ~/template.
                                item = webapp.GetProjectItemFromUrl("~/workarea/template/paramconfiguration.xml");
                                if(item == null)
                                    item = webapp.GetProjectItemFromUrl("~/template/paramconfiguration.xml");
                                parampath = item.PhysicalPath;
                            }
                        }
                    }
                }
            }
            else
            {
                // Run time tries ~/workarea/template first. The fallback has no ~, so MapPath
                // resolves it against the current request's path.
                parampath = System.Web.HttpContext.Current.Request.MapPath("~/workarea/template/paramconfiguration.xml");
                if(!System.IO.File.Exists(parampath))
                    parampath = System.Web.HttpContext.Current.Request.MapPath("template/paramconfiguration.xml");
                if ((path == null || path == "") && (type.ToLower() == "directory"))
                {
                    filepath = System.Web.HttpContext.Current.Server.MapPath("~/workarea/template/taxonomy/taxonomy.ekml");
                    if(!System.IO.File.Exists(filepath))
                        filepath = System.Web.HttpContext.Current.Server.MapPath("template/taxonomy/taxonomy.ekml");
                }
                else
                {
                    filepath = System.Web.HttpContext.Current.Server.MapPath(path);
                }
                // Throws when a named template is absent, with a message pointing design-time
                // users to an absolute URL; an empty path skips this check.
                if ((path != "") && (!File.Exists(filepath)))
                {
                    throw new System.IO.IOException("File \"" + System.Web.HttpContext.Current.Server.MapPath(path) + "\" not found.\nIf you are seeing this in design time, and not run time, you may set the path to be an absolute URL in order to see it rendered in Visual Studio.");
                }
            }
            paramlist = ReadAllParam(parampath);
        }

        /// <summary>
        /// Turns a template file into MarkupData and caches the parsed result under the file path.
        /// The steps run in this order: strip comments and CRLFs, rewrite ShowBubble and
        /// ShowContent tokens, replace parameter names with {index}, keep only the ekmarkup
        /// content, then pull out the bubble, the content and each output view. Any exception is
        /// stored as text in Error instead of being thrown. Such a result is not cached, so the
        /// next call reads the file again.
        /// </summary>
        private static MarkupData Parse(string markupfile, string type, string[] param)
        {
            MarkupData markupdata = null;
            // The lookup uses the file path alone; type and param take no part, so a file parsed
            // once for one control type comes back as it is for any other.
            if (Cache.GetCache(markupfile) != null)
            {                
                markupdata = (MarkupData)Cache.GetCache(markupfile);
            }
            else
            {
                string all_markup = "";
                markupdata = new MarkupData();
                try
                {
                    using (System.IO.TextReader reader = new System.IO.StreamReader(markupfile))
                    {
                        all_markup = reader.ReadToEnd();
                        reader.Close(); reader.Dispose();
                        all_markup = _comments.Replace(all_markup, string.Empty);
                        all_markup = _newline.Replace(all_markup, string.Empty);
                        all_markup = Markup.ReplaceMarkUp(Markup.ReplaceFnMarkup(all_markup, type), param);
                        // The return value replaces all_markup, so from here on it holds only the
                        // text inside <ekmarkup>, and anything outside that element is dropped.
                        all_markup = Markup.ReadTag(ref all_markup, "ekmarkup");
                        // Each ReadTag call leaves a [$ekbubbleinfo] or [$ekcontentinfo]
                        // placeholder in all_markup where the extracted part stood.
                        markupdata.BubbleFormat = Markup.ReadTag(ref all_markup, "ekbubbleinfo");
                        markupdata.ContentFormat = Markup.ReadTag(ref all_markup, "ekcontentinfo");

                        MatchCollection beginoutputmatches = _beginoutput.Matches(all_markup);
                        MatchCollection endoutputmatches = _endoutput.Matches(all_markup);

                        // Views are built only when both tag kinds occur; otherwise View stays
                        // null.
                        if (beginoutputmatches.Count > 0 && endoutputmatches.Count > 0)
                        {
                            System.Collections.Generic.List<MarkupViewData> viewlist = new System.Collections.Generic.List<MarkupViewData>();
                            // The i-th opening tag is paired with the i-th closing tag, so output
                            // blocks are read in order and not nested. A block whose substring or
                            // reading throws is skipped by the inner catch, and the rest are still
                            // added.
                            for (int i = 0; i < beginoutputmatches.Count; i++)
                            {
                                int beginoutputstart = beginoutputmatches[i].Index;
                                int endoutputstart = endoutputmatches[i].Index;
                                int beginoutputlength = beginoutputmatches[i].Length;
                                int endoutputlength = endoutputmatches[i].Length;
                                string markup = "";
                                MarkupViewData viewdata = new MarkupViewData();
                                try
                                {
                                    markup = all_markup.Substring(beginoutputstart + beginoutputlength, endoutputstart - beginoutputstart - beginoutputlength);
                                    viewdata.ViewMode = ReadAttribute(beginoutputmatches[i].ToString(), "mode");
                                    // The ekrepeat content becomes Repeater, and OuterHtml keeps
                                    // the rest of the block with a [$ekrepeat] placeholder in its
                                    // place.
                                    viewdata.Repeater = Markup.ReadTag(ref markup, "ekrepeat");
                                    viewdata.OuterHtml = markup;
                                    viewlist.Add(viewdata);
                                }
                                catch
                                { }
                            }
                            markupdata.View = viewlist.ToArray();
                        }
                    }
                }
                catch (System.Exception e)
                {
                    markupdata.Error = e.ToString();
                }
                
                if (markupdata.Error.Length == 0)
                {
                    Cache.PutCache(markupfile, markupdata, markupfile);
                }
            }
            
            // Each caller gets its own copy, so setting CustomParams or filling URL parameters
            // later does not alter the cached object.
            return (MarkupData)markupdata.Clone();
        }
        
        /// <summary>
        /// Reads each control element of the configuration XML into a MarkupParam. Its id attribute
        /// becomes ControlId, and the name attributes of its child nodes, in document order, become
        /// ParamList. The array is cached under the file path, so later calls with the same path
        /// return it without reading the file. Every control needs an id attribute and each of its
        /// child nodes a name attribute, or the attribute lookup throws.
        /// </summary>
        private static MarkupParam[] ReadAllParam(string paramfile)
        {
            MarkupParam[] marparam = (MarkupParam[])Cache.GetCache(paramfile);
            if ((marparam == null))
            {
                System.Collections.Generic.List<MarkupParam> markupparam;
                markupparam = new System.Collections.Generic.List<MarkupParam>();
                XmlDocument document = new XmlDocument();
                
                // Load throws when paramfile is missing or is not well-formed XML; nothing here
                // catches it.
                document.Load(paramfile);
                XmlNodeList controllist = document.GetElementsByTagName("control");
                for (int i = 0; i < controllist.Count; i++)
                {
                    XmlNode node = controllist[i];
                    string cid = node.Attributes["id"].Value;
                    System.Collections.Generic.List<string> paramlist = new System.Collections.Generic.List<string>();
                    for(int j=0; j<node.ChildNodes.Count; j++)
                    {
                        paramlist.Add(node.ChildNodes[j].Attributes["name"].Value);
                    }
                    MarkupParam mar = new MarkupParam();
                    mar.ControlId = cid;
                    mar.ParamList = paramlist.ToArray();
                    markupparam.Add(mar);
                }
                marparam = markupparam.ToArray();
                Cache.PutCache(paramfile, marparam);
            }
            return marparam;
        }
        
        /// <summary>
        /// Returns the ParamList of the first entry whose ControlId matches type, ignoring case, or
        /// a one-element array holding an empty string when none does. param must not be null.
        /// </summary>
        private static string[] ReadParam(MarkupParam[] param, string type)
        {
            string[] paramlist = new string[] { "" };
            for (int i = 0; i < param.Length; i++)
            {
                if (String.Compare(param[i].ControlId, type, true) == 0)
                {
                    paramlist = param[i].ParamList;
                    break;
                }
            }
            return paramlist;
        }
        
        /// <summary>
        /// Rewrites [$ShowBubble...] and [$ShowContent...] tokens into calls to the JavaScript
        /// handler for this control type, which is matched ignoring case; any other type returns
        /// html unchanged. Each {n} in a call has the same form ReplaceMarkUp gives to parameter
        /// names, so {5} matches the form given to the sixth name of a parameter list.
        /// </summary>
        private static string ReplaceFnMarkup(string html, string type)
        {
            switch (type.ToString().ToLower())
            {
                case "collection":
                    html = ReplaceFnBubbleWidth(html, "OnCollectionBubble({5},width,event);");
                    html = ReplaceFnShowContent(html, "OnCollectionItemShow({5},tagid);");
                    break;
                case "listsummary":
                    html = ReplaceFnBubbleWidth(html, "OnListSummaryBubble({5},width,event);");
                    html = ReplaceFnShowContent(html, "OnListSummaryItemShow({5},tagid);");
                    break;
                case "metadatalist":
                    html = ReplaceFnBubbleWidth(html, "OnMetaDataListBubble({3},width,event);");
                    html = ReplaceFnShowContent(html, "OnMetaDataListItemShow({3},tagid);");
                    break;
                case "directory":
                    html = ReplaceFnBubbleWidth(html, "OnDirectoryItemBubble({4},width,event);");
                    html = ReplaceFnShowContent(html, "OnDirectoryItemShow({4},'{7}',tagid);");
                    break;
                case "contentlist":
                    html = ReplaceFnBubbleWidth(html, "OnContentListBubble({3},width,event);");
                    html = ReplaceFnShowContent(html, "OnContentListItemShow({3},tagid);");
                    break;
                case "messageboard":
                     html = ReplaceFnBubbleWidth(html, "OnMessageBoardBubble({5},width,event);");
                     html = ReplaceFnShowContent(html, "OnMessageBoardItemShow({5},tagid);");
                     break;
            }
            return html;
        }
        
        /// <summary>
        /// Replaces each [$ShowBubble...] token with bubbleinfowindow, its width word swapped for
        /// the quoted width found in the token, or '0' when none is given. Scanning starts 12
        /// characters after the token start, the length of "[$ShowBubble". Example:
        /// "[$ShowBubble(300)]" for collection gives "OnCollectionBubble({5},'300',event);".
        /// </summary>
        private static string ReplaceFnBubbleWidth(string html, string bubbleinfowindow)
        {
            
            string try_html = "";
            string lookupkey = "[$ShowBubble";
            int index = html.IndexOf(lookupkey);
            if ((index != -1))
            {
                for (int i = (index + 12); (i < html.Length); i++)
                {
                    lookupkey = (lookupkey + html[i].ToString());
                    if (html[i] == char.Parse("]"))
                    {
                        break;
                    }
                    if (!char.IsPunctuation(html, i) || html[i] == char.Parse(","))
                    {
                        try_html = (try_html + html[i].ToString());
                    }
                }
                html = html.Replace(lookupkey, bubbleinfowindow.Replace("width", (try_html.Trim() == "") ? "'0'" : "'" + try_html + "'"));
                // Replace already swapped every identical token, so the recursion moves on to any
                // token with a different width and stops when none remains.
                html = ReplaceFnBubbleWidth(html, bubbleinfowindow);
            }
            return html;
        }
        
        /// <summary>
        /// Follows the same scheme for [$ShowContent...], which is 13 characters long, and replaces
        /// the tagid word. Quotes and underscores are kept, so "[$ShowContent('a_b')]" gives 'a_b'
        /// and, for collection, "OnCollectionItemShow({5},'a_b');"; an empty argument gives ''.
        /// </summary>
        private static string ReplaceFnShowContent(string html, string showcontentinfo)
        {
            string try_html = "";
            string lookupkey = "[$ShowContent";
            int index = html.IndexOf(lookupkey);
            if ((index != -1))
            {
                for (int i = (index + 13); (i < html.Length); i++)
                {
                    lookupkey = (lookupkey + html[i].ToString());
                    if (html[i] == char.Parse("]"))
                    {
                        break;
                    }
                    if (!char.IsPunctuation(html, i) || html[i] == char.Parse("'") || html[i] == char.Parse("_"))
                    {
                        try_html = (try_html + html[i].ToString());
                    }
                }
                html = html.Replace(lookupkey, showcontentinfo.Replace("tagid", (try_html.Trim() == "") ? "''" : try_html));
                html = ReplaceFnShowContent(html, showcontentinfo);
            }
            return html;
        }
        
        /// <summary>
        /// Replaces each parameter name with {i}, its position in the list, working in list order.
        /// The first name is replaced first, so a name contained in a later one changes that one
        /// too: with Id before ContentId, ContentId becomes Content{0} and is then not found.
        /// </summary>
        private static string ReplaceMarkUp(string html, string[] param)
        {
            for (int i = 0; i < param.Length; i++)
            {
                html = html.Replace(param[i], "{" + i + "}");
            }
            return html;
        }
        
        /// <summary>
        /// True when the application's appSettings section has no entries. A site with no
        /// appSettings entries at run time is therefore treated as design time, which changes how
        /// paths are resolved and leaves URL parameters unfilled.
        /// </summary>
        private static bool DesignTime
        {
            get
            {
                if ((System.Configuration.ConfigurationManager.AppSettings.Count != 0))
                {
                    return false;
                }
                return true;
            }
        }
        
        /// <summary>
        /// Reads an attribute written as name="value" from html. It jumps past the name plus two
        /// characters, the equals sign and the opening quote, and collects characters up to the
        /// next quote. Example: '&lt;ekoutput mode="list"&gt;' with mode gives "list". The first
        /// occurrence of attname anywhere in the text is used, and a missing attribute gives "".
        /// </summary>
        private static string ReadAttribute(string html, string attname)
        {
            string result = "";
            int startpoint = html.IndexOf(attname);
            if ((startpoint != -1))
            {
                for (int i = (startpoint + attname.Length + 2); (i < html.Length); i++)
                {
                    if (html[i] == char.Parse("\""))
                    {
                        break;
                    }
                    result = (result + html[i].ToString());
                }
            }
            return result;
        }
    }
    
    
    /// <summary>
    /// Plain data holder for breadcrumb markup pieces; every property wraps a string field with no
    /// further logic.
    /// </summary>
    [Serializable()]
    internal class TaxonomyBreadCrumb
    {
        private string _bctitle;
        private string _bcrootlink;
        private string _bcactivelink;
        private string _bchyperlink;
        private string _bcseparator;
        private string _bcouterhtml;
        
        public string Title
        {
            get
            {
                return _bctitle;
            }
            set
            {
                _bctitle = value;
            }
        }
        public string RootLink
        {
            get
            {
                return _bcrootlink;
            }
            set
            {
                _bcrootlink = value;
            }
        }
        public string ActiveLink
        {
            get
            {
                return _bcactivelink;
            }
            set
            {
                _bcactivelink = value;
            }
        }
        public string HyperLink
        {
            get
            {
                return _bchyperlink;
            }
            set
            {
                _bchyperlink = value;
            }
        }
        public string Separator
        {
            get
            {
                return _bcseparator;
            }
            set
            {
                _bcseparator = value;
            }
        }        
        public string OuterHtml
        {
            get
            {
                return _bcouterhtml;
            }
            set
            {
                _bcouterhtml = value;
            }
        }
        
        /// <summary>
        /// Starts every field as "", so the getters do not return null before a value is set.
        /// </summary>
        public TaxonomyBreadCrumb()
        {
            _bctitle = "";
            _bcrootlink = "";
            _bcactivelink = "";
            _bchyperlink = "";
            _bcseparator = "";
            _bcouterhtml = "";
        }
    }


    /// <summary>
    /// Parsed template as held by the cache. BubbleFormat and ContentFormat hold the ekbubbleinfo
    /// and ekcontentinfo content. View holds one entry per ekoutput block, or null when there were
    /// none. CustomParams holds the query part of the requested path, and an empty Error means
    /// parsing worked.
    /// </summary>
    [Serializable()]
    internal class MarkupData : System.ICloneable
    {
        private string _bubbleformat;
        private string _contentformat;
        private string _error;
        private MarkupViewData[] _view;
        private System.Collections.Specialized.NameValueCollection _customParams;

        public string BubbleFormat
        {
            get
            {
                return _bubbleformat;
            }
            set
            {
                _bubbleformat = value;
            }
        }
        public string ContentFormat
        {
            get
            {
                return _contentformat;
            }
            set
            {
                _contentformat = value;
            }
        }
        public string Error
        {
            get
            {
                return _error;
            }
            set
            {
                _error = value;
            }
        }
        public MarkupViewData[] View
        {
            get
            {
                return _view;
            }
            set
            {
                _view = value;
            }
        }

        public System.Collections.Specialized.NameValueCollection CustomParams
        {
            get
            {
                return _customParams;
            }
            set
            {
                _customParams = value;
            }
        }

        public MarkupData()
        {
            _contentformat = "";
            _bubbleformat = "";
            _error = "";
            _view = null;
            _customParams = null;
        }

        /// <summary>
        /// Builds new MarkupViewData objects and a new NameValueCollection, so the copy's views and
        /// parameters can be changed without touching this instance; the strings are shared since
        /// they cannot change. Null view entries stay null, and any exception makes it return null.
        /// </summary>
        public Object Clone()
        {
            MarkupData markupdata = null;
            try
            {
                markupdata = new MarkupData();
                markupdata.BubbleFormat = _bubbleformat;
                markupdata.ContentFormat = _contentformat;
                markupdata.Error = _error;
                if (_view != null)
                {
                    MarkupViewData[] viewcopy = new MarkupViewData[_view.Length];
                    for (int i = 0; i < _view.Length; i++)
                    {
                        if (_view[i] != null)
                        {
                            viewcopy[i] = new MarkupViewData();
                            viewcopy[i].ViewMode = _view[i].ViewMode;
                            viewcopy[i].Repeater = _view[i].Repeater;
                            viewcopy[i].OuterHtml = _view[i].OuterHtml;
                        }
                    }
                    markupdata.View = viewcopy;
                }
                if (_customParams != null)
                {
                    markupdata.CustomParams = new System.Collections.Specialized.NameValueCollection(_customParams);
                }
            }
            catch
            {
                markupdata = null;
            }
            return (Object)markupdata;
        }
    }
    
    
    /// <summary>
    /// One &lt;ekoutput&gt; block: ViewMode comes from its mode attribute, Repeater is the ekrepeat
    /// content, and OuterHtml is the rest with a [$ekrepeat] placeholder. It has no constructor, so
    /// its fields start as null.
    /// </summary>
    [Serializable()]
    internal class MarkupViewData
    {
        private string _viewmode;
        private string _repeater;
        private string _text;
        
        public string ViewMode
        {
            get
            {
                return _viewmode;
            }
            set
            {
                _viewmode = value;
            }
        }
        public string Repeater
        {
            get
            {
                return _repeater;
            }
            set
            {
                _repeater = value;
            }
        }
        public string OuterHtml
        {
            get
            {
                return _text;
            }
            set
            {
                _text = value;
            }
        }
    }
    
    
    /// <summary>
    /// Parameter names for one control type from the configuration file; the order of ParamList
    /// sets the {index} each name receives.
    /// </summary>
    [Serializable()]    
    internal class MarkupParam
    {
        private string _controlid;
        private string[] _paramlist;

        public string ControlId
        {
            get
            {
                return _controlid;
            }
            set
            {
                _controlid = value;
            }
        }
        public string[] ParamList
        {
            get
            {
                return _paramlist;
            }
            set
            {
                _paramlist = value;
            }
        }
        
        public MarkupParam()
        {
            _controlid = "";
            _paramlist = new string[] { "" };
        }
    }
}
namespace Jallavik.Cms.Controls
{
	using System;
    using System.ComponentModel;
    using System.ComponentModel.Design;
    using System.Web.UI.Design.WebControls;
    using System.Drawing.Design;
    using System.Xml;
    
	/// <summary>
	/// Property-grid editor that picks a taxonomy id through TaxonomyBrowserDialog and updates the
	/// edited control's language from the dialog.
	/// </summary>
	public class TaxonomyIdUiTypeEditor : UITypeEditor
	{

        /// <summary>
        /// Modal makes the property grid show a button that calls EditValue; without an instance,
        /// the base style is used.
        /// </summary>
        public override UITypeEditorEditStyle GetEditStyle(ITypeDescriptorContext context)
        {
            if (context != null && context.Instance != null)
            {
                return UITypeEditorEditStyle.Modal;
            }
            return base.GetEditStyle(context);
        }

        /// <summary>
        /// Opens the dialog with the current value and language and returns the chosen directory on
        /// OK, or value unchanged otherwise. context.Instance must be an EkWebControl, or the cast
        /// throws.
        /// </summary>
        public override object EditValue(ITypeDescriptorContext context, IServiceProvider provider, object value)
        {
            if (context != null && provider != null && context.Instance != null)
            {
                // Used when the control's LanguageID is 0.
                int langid = 1033;
                
                EkWebControl webctrl = (EkWebControl)context.Instance;
                if (webctrl.LanguageID != 0)
                {
                    langid = webctrl.LanguageID;
                }
                TaxonomyBrowserDialog dialog = new TaxonomyBrowserDialog(value, langid);      
                if (dialog.ShowDialog() == System.Windows.Forms.DialogResult.OK)
                {
                    value = dialog.GetSelectedDirectory();
                    // A positive language from the dialog is copied to LanguageID; otherwise the
                    // control's Language property is set to 1033.
                    if(dialog.LanguageId > 0)
                    {
                        webctrl.LanguageID = dialog.LanguageId;
                    }
                    else
                    {
                        webctrl.Language = 1033;
                    }
                }
                // Runs after both the OK and the cancel path, before the value is returned.
                dialog.Dispose();
                return value;
            }
            return value;
        }
    }
}
