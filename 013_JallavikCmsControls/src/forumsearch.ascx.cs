/*
 * Renders a page of forum search results as an HTML table appended to the shared `_DisplayText`
 * builder. `SearchRender` only reads the result rows in `_table`, the total in `_resultCount` and
 * the page in `_currentpage`, so these must be filled for the requested page before it runs. It
 * first works out the page count and a window of page links. It then writes a header with the
 * "Results x - y of z" range, and for each row a title link, a dated "last post" line and a
 * summary snippet. Page links call a client-side script instead of navigating, and the same paging
 * markup is written above and below the results.
 */
namespace Jallavik.Cms.Controls
{
	using System;
    using System.Globalization;
	using System.Web;
	using System.Web.Caching;
	using System.Web.Security;
	using System.Web.SessionState;
	using System.Web.UI;
	using System.Web.UI.HtmlControls;
	using System.Web.UI.WebControls;
    using System.Text;
	using System.Xml.XPath;
    using Jallavik.Cms;
    using Jallavik.Cms.Commerce;
    using Jallavik.Cms.Content;
    using Jallavik.Cms.Controls;
    using Jallavik.Cms.Common;
    using Jallavik.Cms.DataIO;
    using Jallavik.Cms.Framework.Content;
    using Jallavik.Cms.Framework.UI;
    using Jallavik.Cms.Localization;
	using Jallavik.Cms.Organization;
	using Jallavik.Cms.Personalization;
    using Jallavik.Cms.User;
	using Jallavik.Cms.URLAliasing;
	using Jallavik.Cms.WebSearch;

	public partial class Forum : EkWebPart, ICallbackEventHandler
	{
        /// <summary>
        /// Builds the whole results table in one pass; the only request state it writes back is the
        /// path, the query string and a zero `_currentpage` raised to 1.
        /// </summary>
        private void SearchRender(string Terms, long SearchInForum)
        {
            int pagenumbers = 1;
            string paging = "";
            // Path and query string are kept in fields because every result link below is built
            // from them through `getencodedurlstring`.
            _urlpath = Context.Request.Url.AbsolutePath;
            _urlparams = Context.Request.QueryString;

			CultureInfo ci;
			// The content language decides the date patterns; if no culture can be built from it,
			// the constructor throws and culture 1033 is used instead.
			try { ci = new CultureInfo(Connection.api.ContentLanguage, false); }
			catch { ci = new CultureInfo(1033, false); }
			
            DateTimeFormatInfo clientDateFormat = new DateTimeFormatInfo();
			DateTimeFormatInfo myDateFormat = new DateTimeFormatInfo();
			DateTimeFormatInfo serverDateFormat = DateTimeFormatInfo.CurrentInfo;

			// Only this culture's long date and short time patterns are used later, to format each
			// result's creation date.
			clientDateFormat = ci.DateTimeFormat;
            _DisplayText.Append("<a name=\"ektopheader\"></a>").Append(Environment.NewLine);
            _DisplayText.Append("<table class=\"content ekContent\" cellspacing=\"1\" cellpadding=\"0\" border=\"0\">").Append(Environment.NewLine);
            _DisplayText.Append("<tr>").Append(Environment.NewLine);
            _DisplayText.Append("\t<td colspan=\"3\" style=\"padding:0px\">").Append(Environment.NewLine);
            _DisplayText.Append("\t\t<table border=\"0\" cellpadding=\"0\" cellspacing=\"0\" class=\"header1 ekHeader1Search\">").Append(Environment.NewLine);
            _DisplayText.Append("\t\t\t<tr class=\"header1\">").Append(Environment.NewLine);

            // With no rows only a "No Results" cell is written; `paging` stays empty and the
            // result loop is skipped, so just the header and footer rows remain.
            if (_table == null || _table.Rows.Count == 0){
                _DisplayText.Append("\t\t\t\t<td class=\"header1\"><span>No Results Have Been Found</span></td>").Append(Environment.NewLine);
            }
            else{
                // Ceiling division for the page count: 23 results at 10 per page gives 23/10 = 2
                // with remainder 3, so 3 pages; 20 results gives exactly 2. If either value is
                // zero, `pagenumbers` stays 1 and no page links are made.
                if (_resultCount > 0 & MaxResults > 0){
                    if (_resultCount % MaxResults == 0){
                        pagenumbers = _resultCount / MaxResults;
                    }
                    else{
                        pagenumbers = (_resultCount / MaxResults) + 1;
                    }
                }
                // Page 0 means no page was chosen, so it is treated as the first page.
                if (_currentpage == 0){
                    _currentpage = 1;
                }

                // Range shown in the header: page 2 of 23 results at 10 per page gives 11 to 20,
                // and page 3 gives 21 to 23, because the end is capped at `_resultCount`.
                int startnumber  = (((_currentpage - 1) * MaxResults) + 1);
                int endnumber = 0;
                if (_resultCount > (_currentpage * MaxResults)){
                    endnumber = (_currentpage * MaxResults);
                }
                else{
                    endnumber = _resultCount;
                }
                if (pagenumbers <= 1){
                    paging = "";
                }
                else{
                    // The link window aims at about ten page numbers. With fewer than ten pages
                    // every page is listed; otherwise the window starts five pages before the
                    // current one.
                    int displaymore = 10;
                    int startpoint = 1;
                    if (pagenumbers < 10){
                        startpoint = 1;
                        displaymore = pagenumbers;
                    }
                    else{
                        // Example with 20 pages: page 8 gives 3 to 13. Page 3 gives 1 to 10. Page
                        // 1 matches neither branch and keeps the defaults 1 to 10.
                        if (_currentpage > 5){
                            startpoint = _currentpage - 5;
                            displaymore = _currentpage + 5;
                        }
                        else if (_currentpage > 1){
                            startpoint = 1;
                            displaymore = startpoint + 9;
                        }
                        int adjust = 0;
                        // A window running past the last page is shifted left by the overshoot.
                        // For page 18 of 20 the window 13 to 23 becomes 10 to 20.
                        if (displaymore > pagenumbers){
                            adjust = displaymore - pagenumbers;
                            displaymore = pagenumbers;
                            startpoint = startpoint - adjust;
                        }
                        // A shift past page 1 is pushed back right and capped again. For page 6 of
                        // 10 the window 1 to 11 becomes 0 to 10, then 1 to 11, then 1 to 10.
                        if (startpoint < 1){
                            adjust = 1 - startpoint;
                            startpoint = 1;
                            displaymore = displaymore + adjust;
                            if (displaymore > pagenumbers){
                                displaymore = pagenumbers;
                            }
                        }
                    }
                    // "Previous" appears only after page 1 and "next" only before the last page,
                    // with labels from the message resources in `LanguageID`. Each link passes
                    // `__ecmcurrentpage` to `__LoadForumSearchResult`, and `return false` keeps
                    // the "#" href from navigating.
                    StringBuilder pagingarray = new StringBuilder();
                    if (_currentpage > 1){
                        pagingarray.Append("<a href=\"#\" onclick=\"__LoadForumSearchResult(EkForumSearch.getArguements(),'control=__forumsearchresult&amp;__ecmcurrentpage=" + (_currentpage - 1).ToString() + "');return false;\">" + Connection.api.EkMsgRef.GetMessageForLanguage("previous", LanguageID) + "</a>&#160;");
                    }
                    for (int cnt = startpoint; cnt <= displaymore; cnt++){
                        if (_currentpage == cnt){
                            // The current page is written as plain text, not as a link.
                            pagingarray.Append(cnt + "&#160;");
                        }
                        else{
                            pagingarray.Append("<a href=\"#\" onclick=\"__LoadForumSearchResult(EkForumSearch.getArguements(),'control=__forumsearchresult&amp;__ecmcurrentpage=" + cnt + "');return false;\">" + cnt + "</a>&#160;");
                        }
                    }
                    if (_currentpage < pagenumbers){
                        pagingarray.Append("<a href=\"#\" onclick=\"__LoadForumSearchResult(EkForumSearch.getArguements(),'control=__forumsearchresult&amp;__ecmcurrentpage=" + (_currentpage + 1).ToString() + "');return false;\">" + Connection.api.EkMsgRef.GetMessageForLanguage("next", LanguageID) + "</a>&#160;");
                    }
                    paging = pagingarray.ToString();
                }
                _DisplayText.Append("\t\t\t\t<td class=\"header1\"><span>Results " + startnumber.ToString() + " - " + endnumber.ToString() + " of " + _resultCount.ToString() + "</span></td>").Append(Environment.NewLine);
            }
            // Empty right-aligned cell that closes the header row.
            _DisplayText.Append("\t\t\t\t<td align=\"right\">").Append(Environment.NewLine);
            _DisplayText.Append("\t\t\t\t</td>").Append(Environment.NewLine);
            _DisplayText.Append("\t\t\t</tr>").Append(Environment.NewLine);
            _DisplayText.Append("\t\t</table>").Append(Environment.NewLine);
            _DisplayText.Append("\t</td>").Append(Environment.NewLine);
            _DisplayText.Append("</tr>").Append(Environment.NewLine);
            _DisplayText.Append("<tr class=\"header2\">").Append(Environment.NewLine);
            _DisplayText.Append("\t<td colspan=\"3\" align=\"right\" class=\"header2links\">").Append(Environment.NewLine);
            // First copy of the paging links; the same string is written again in the footer row.
            _DisplayText.Append("\t" + paging).Append(Environment.NewLine);
            _DisplayText.Append("\t</td>").Append(Environment.NewLine);
            _DisplayText.Append("</tr>").Append(Environment.NewLine);

            long objectid = -1;
            if (_table != null && _table.Rows.Count > 0){
                for (int i = 0; i < _table.Rows.Count; i++){
                    // Used only as the CSS class of the date row and its cells.
                    string previousposts = "postheader";
                    string characterization = Jallavik.Cms.WebSearch.Utils.TransformSummaryToHTML(_table.Rows[i]["Characterization"].ToString());
                    // The summary is cut just before the last case-insensitive match of the title.
                    // "reply text My Thread" with the title "My Thread" becomes "reply text ". If
                    // the title is not found the summary stays whole, and a match at position 0
                    // leaves it empty.
                    int titlepos = characterization.ToLower().LastIndexOf(_table.Rows[i]["DocTitle"].ToString().ToLower());
                    if (characterization.Length > 0 && characterization.Length > (titlepos + 1) && titlepos > -1){
                        characterization = characterization.Substring(0, titlepos);
                    }
										
                    _DisplayText.Append("<tr class=\"header2\">" + Environment.NewLine);

                    // The object ID comes either from the fixed default or from the request, and
                    // it is read again for every row.
                    if(ObjectStatic)
                    {
                        objectid = DefaultObjectID;
                    }
                    else
                    {
                        objectid = GetObjectParameter();
                    }

                    // A nonzero object ID adds `_ObjectParameter` and its value to the link;
                    // otherwise that name and value are left out. Both branches pass the result's
                    // `ContentID64`, and the title text is HTML-encoded.
                    if (objectid != 0)
                    {
                        _DisplayText.Append(" <td colspan=\"3\"><a href=\"").Append(_urlpath).Append(getencodedurlstring(new string[] { _dynamicGroupParam, _dynamicForumParam, _dynamicThreadParam, _ObjectParameter, "m", "u", "objectid", "objecttype", "page", "tellara", "pm", "sterms", "forum" }, new string[] { "posts", "", _table.Rows[i]["ContentID64"].ToString(), objectid.ToString() }, _urlparams)).Append("\">" + HttpUtility.HtmlEncode(_table.Rows[i]["DocTitle"].ToString()) + "</a></td>" + Environment.NewLine);
                    }
                    else
                    {
                        _DisplayText.Append(" <td colspan=\"3\"><a href=\"").Append(_urlpath).Append(getencodedurlstring(new string[] { _dynamicGroupParam, _dynamicForumParam, _dynamicThreadParam, "m", "u", "objectid", "objecttype", "page", "tellara", "pm", "sterms", "forum" }, new string[] { "posts", "", _table.Rows[i]["ContentID64"].ToString() }, _urlparams)).Append("\">" + HttpUtility.HtmlEncode(_table.Rows[i]["DocTitle"].ToString()) + "</a></td>" + Environment.NewLine);
                    }
                    _DisplayText.Append("</tr>" + Environment.NewLine);
                    // Date row: an empty two-column cell, then the "last post" label and date in
                    // the wide cell.
                    _DisplayText.Append("<tr class=\"").Append(previousposts).Append("\">").Append(Environment.NewLine);
                    _DisplayText.Append("\t").Append(Environment.NewLine);
                    _DisplayText.Append("\t<td width=\"140px\" colspan=\"2\">");
                    _DisplayText.Append(Environment.NewLine);
                    _DisplayText.Append("\t</td>").Append(Environment.NewLine);
                    _DisplayText.Append("").Append(Environment.NewLine);
                    _DisplayText.Append("\t<td width=\"80%\">").Append(Environment.NewLine);
                    _DisplayText.Append("\t\t<table cellspacing=\"0\" cellpadding=\"0\" width=\"100%\">").Append(Environment.NewLine);
                    _DisplayText.Append("\t\t<tr>").Append(Environment.NewLine);
                    _DisplayText.Append("\t\t\t<td class=\"").Append(previousposts).Append("\">").Append(Environment.NewLine);
                    _DisplayText.Append("\t\t\t\t<b>").Append(Connection.api.EkMsgRef.GetMessageForLanguage("lbl last post", LanguageID)).Append(":</b> ").Append(Environment.NewLine);
					DateTime d;
					string _shortdate = "";
					string _shorttime = "";
					// If `DateCreated` does not parse, date and time stay empty and only the label
					// is shown. A parsed value goes through
					// `EkFunctions.ConvertDateTimeUtcToClient` with the request's user time zone.
					if (DateTime.TryParse(_table.Rows[i]["DateCreated"].ToString(), out d))
					{
						DateTime new_d = EkFunctions.ConvertDateTimeUtcToClient(d, Jallavik.Cms.CommonApi.Current.RequestInformationRef.UserTimeZone);
						// The patterns come from the content culture, but `ToString(string)` takes
						// month and day names from the thread's current culture.
						_shortdate = new_d.ToString(clientDateFormat.LongDatePattern);
						_shorttime = new_d.ToString(clientDateFormat.ShortTimePattern);
					}
                    _DisplayText.Append("\t\t\t\t").Append(_shortdate).Append(" ").Append(_shorttime).Append(Environment.NewLine);
                    _DisplayText.Append("\t\t\t</td>").Append(Environment.NewLine);
                    _DisplayText.Append("\t\t\t<td class=\"").Append(previousposts).Append("\" align=\"right\">").Append(Environment.NewLine);
                    _DisplayText.Append("\t\t\t\t").Append(Environment.NewLine);
                    _DisplayText.Append("\t\t\t</td>").Append(Environment.NewLine);
                    _DisplayText.Append("\t\t</tr>").Append(Environment.NewLine);
                    _DisplayText.Append("\t\t</table>").Append(Environment.NewLine);
                    _DisplayText.Append("\t</td>").Append(Environment.NewLine);
                    _DisplayText.Append("</tr>").Append(Environment.NewLine);
                    // Post row: an empty user box, then the trimmed summary, which is written into
                    // the page as markup.
                    _DisplayText.Append("<tr class=\"post\">").Append(Environment.NewLine);
                    _DisplayText.Append("\t<td valign=\"top\" class=\"UserBox\" colspan='2'>").Append(Environment.NewLine);
                    _DisplayText.Append("\t</td>").Append(Environment.NewLine);
                    _DisplayText.Append("\t<td valign=\"top\" class=\"message\">").Append(Environment.NewLine);
                    _DisplayText.Append("\t\t" + characterization + "<br />").Append(Environment.NewLine);
                    _DisplayText.Append("\t</td>").Append(Environment.NewLine);
                    _DisplayText.Append("</tr>").Append(Environment.NewLine);
                    _DisplayText.Append("<tr class=\"postfooter\">").Append(Environment.NewLine);
                    _DisplayText.Append("\t<td class=\"small\" colspan='2'>").Append(Environment.NewLine);
                    // "Back to top" links to the `ektopheader` anchor written at the start, on the
                    // current raw URL, attribute-encoded.
                    _DisplayText.Append("\t\t<a href=\"" + HttpUtility.HtmlAttributeEncode(HttpContext.Current.Request.RawUrl)+"#ektopheader\">").Append(Connection.api.EkMsgRef.GetMessageForLanguage("lbl backtotop", LanguageID) + "</a>").Append(Environment.NewLine);
                    _DisplayText.Append("\t</td>").Append(Environment.NewLine);
					
                    _DisplayText.Append("\t<td class=\"postfooter\">").Append(Environment.NewLine);
                    _DisplayText.Append("\t\t<table border=\"0\" cellpadding=\"0\" cellspacing=\"0\" width=\"100%\">").Append(Environment.NewLine);
                    _DisplayText.Append("\t\t<tr>").Append(Environment.NewLine);
                    _DisplayText.Append("\t\t\t<td>").Append(Environment.NewLine);
                    _DisplayText.Append("\t\t\t</td>").Append(Environment.NewLine);
                    _DisplayText.Append("\t\t\t<td align=\"right\"><span class='smallfont'>");
                    _DisplayText.Append("</span></td>").Append(Environment.NewLine);
					
                    _DisplayText.Append("").Append(Environment.NewLine);
                    _DisplayText.Append("\t\t</tr>").Append(Environment.NewLine);
                    _DisplayText.Append("\t\t</table>").Append(Environment.NewLine);
                    _DisplayText.Append("\t</td>").Append(Environment.NewLine);
                    _DisplayText.Append("</tr>").Append(Environment.NewLine);
                    // A thin spacer row separates one result from the next.
                    _DisplayText.Append("<tr class=\"postsep\"><td colspan=\"3\" style=\"height:5px\"></td></tr>").Append(Environment.NewLine);
                }
            }
			// Footer repeats the paging links and closes the outer table opened at the top.
			_DisplayText.Append("<tr class=\"header2\">").Append(Environment.NewLine);
			_DisplayText.Append("\t<td colspan=\"3\" align=\"right\" class=\"header2links\">").Append(Environment.NewLine);
			_DisplayText.Append("\t" + paging).Append(Environment.NewLine);
			_DisplayText.Append("\t</td>").Append(Environment.NewLine);
			_DisplayText.Append("</tr>").Append(Environment.NewLine);
			_DisplayText.Append("</table>").Append(Environment.NewLine);
		}
	}
}
