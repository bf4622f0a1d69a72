/*
 * Builds the full HTML for one request of the Forum control, picked by _displaymode, and stores it
 * in Text. ReadAll first fills a CustomAttributeList with settings every mode shares, and may stop
 * early for group forums the user cannot use. It then branches: most modes pass that list by ref
 * to Connection.GetBoardString and add a stylesheet link, search writes its own form and script,
 * and the posting modes either save a submitted post and redirect or render an editor form. The
 * content language is saved into m_langIDBak at the start and set again at the end.
 */
using Microsoft.VisualBasic;
using Jallavik.Cms;
using Jallavik.Cms.Commerce;
using Jallavik.Cms.Common;
using Jallavik.Cms.Content;
using Jallavik.Cms.Framework.UI.Controls.ZenteTo;
using Jallavik.Cms.Interfaces.Context;
using Jallavik.Cms.Site;
using Jallavik.Cms.User;
using Newtonsoft.Json;
using System;
using Telerik.Web.UI;

using System.Text;
using System.ComponentModel;
using System.Web.UI;
using System.IO;
using System.Web.UI.WebControls;
using System.ComponentModel.Design;
using System.Web.SessionState;
using System.Web;

namespace Jallavik.Cms.Controls
{
	public partial class Forum : EkWebPart, ICallbackEventHandler
	{
		void ReadAll() 
		{
			
			// _DisplayText is recreated on each call so output from an earlier call never carries
			// over; every branch appends to it and it becomes Text only at the very end, so any
			// early return leaves Text as it was.
			_DisplayText = new StringBuilder();
			int iLanguage = this.LanguageID; 
			// In the designer with no web service connection there is nothing to fetch, so the
			// method stops before touching Connection or the request.
			if (!CmsConnection.WSExists && DesignTime)
			{
				return;
			}
			if (! DesignTime)
			{
				// The current content language is kept in m_langIDBak because several branches
				// below change RequestInformationRef.ContentLanguage; the closing block puts it
				// back unless a LanguageID attribute takes precedence.
				m_langIDBak = (int) Connection.api.RequestInformationRef.ContentLanguage;
			}
			
			//Added to enable smartform page to be processed in category mode.
			if (RunTime && Page.Request.QueryString["category_mode"] != null && Page.Request.QueryString["category_mode"] == "1")
			{
				// Only the exact query value "1" turns CategoryMode on; any other value, or no
				// value, leaves the property as it was, since nothing here sets it to false.
				CategoryMode = true;
			}
			// CustomAttributeList carries named settings into Connection.GetBoardString and the
			// other board calls. It is passed there by ref, so those calls can change it, and the
			// stylesheet and LanguageID entries are read back after them. DoesAtrributeExist tells
			// whether a name has been added.
			CustomAttributeList CustomAttributeData = new CustomAttributeList();
			long iAttNdx = 0;
			CustomAttributeData.Add(iAttNdx, "DynamicGroupParam", _dynamicGroupParam);
			CustomAttributeData.Add(iAttNdx++, "DynamicForumParam", _dynamicForumParam);
			CustomAttributeData.Add(iAttNdx++, "DynamicThreadParam", _dynamicThreadParam);
			CustomAttributeData.Add(iAttNdx++, "HighlightedRoles", new int[] { _highlightedRoles });
			CustomAttributeData.Add(iAttNdx++, "dynamicparameter");
			// "dynamicparameter" is added without a value and then filled through the indexer, the
			// same two-step pattern used below for theme, stylesheet, profilelink and the private
			// message body.
			CustomAttributeData["dynamicparameter"].Value = DynamicParameter;
			
			CustomAttributeData.Add(iAttNdx++, "addlinktag", false);
			// theme is added only when absent and then always overwritten with _theme, so the
			// final value comes from the control property either way.
			if (!CustomAttributeData["theme"].DoesAtrributeExist)
			{
				CustomAttributeData.Add(iAttNdx++, "theme");
			}
			CustomAttributeData["theme"].Value = _theme;
			// The stylesheet entry is created here only when _stylesheet has text. The per-mode
			// blocks further down test DoesAtrributeExist for "stylesheet" after GetBoardString
			// has run and write a link only if the entry exists at that point.
			if (!String.IsNullOrEmpty(_stylesheet) && !CustomAttributeData["stylesheet"].DoesAtrributeExist)
			{

				// stylesheets defined in web form will override the one defined in the widget property. The latter serves as a default.
				CustomAttributeData.Add(iAttNdx++, "stylesheet");
				CustomAttributeData["stylesheet"].Value = _stylesheet;
			}
			// forumObjectType and forumObjectId describe the object the forum belongs to;
			// GetObjectParameter is called again for the group checks below and when a new group
			// topic is added.
			CustomAttributeData.Add(iAttNdx++, "forumObjectType", _BoardType);
			CustomAttributeData.Add(iAttNdx++, "forumObjectId", GetObjectParameter());
			
			//Duplicated Code!
			//Group Check!
			if (_BoardType == EkEnumeration.CMSForumTypes.Groups)
			{
				//Access Permisions 
				EkEnumeration.GroupMemberStatus groupAccess = GroupAccess(GetObjectParameter());
				// For group boards the access status and enrolment flag are handed to the renderer
				// as attributes, and the same two values decide whether anything is shown at all.
				bool forumGroupEnroll = GroupEnroll(GetObjectParameter());
				CustomAttributeData.Add(iAttNdx++, "forumGroupAccess", groupAccess);
				CustomAttributeData.Add(iAttNdx++, "forumGroupId", GetObjectParameter());
				CustomAttributeData.Add(iAttNdx++, "forumGroupEnroll", forumGroupEnroll);
				// A visitor who is not enrolled and whose status is none of Member, Admin or
				// SuperAdmin gets nothing: the method returns before the switch, so Text is not
				// assigned on this call and the content-language step at the end is skipped too.
				if (!forumGroupEnroll &&
					groupAccess != EkEnumeration.GroupMemberStatus.Member &&
					groupAccess != EkEnumeration.GroupMemberStatus.Admin &&
					groupAccess != EkEnumeration.GroupMemberStatus.SuperAdmin)
				{
					return;
				}
			}
			
			// profilelink and profilelinktarget follow the add-if-absent, then overwrite pattern;
			// the link target is stored as its string form.
			if (!CustomAttributeData["profilelink"].DoesAtrributeExist)
			{
				CustomAttributeData.Add(iAttNdx++, "profilelink");
			}
			CustomAttributeData["profilelink"].Value = _profilelink;
			if (!CustomAttributeData["profilelinktarget"].DoesAtrributeExist)
			{
				CustomAttributeData.Add(iAttNdx++, "profilelinktarget");
			}
			CustomAttributeData["profilelinktarget"].Value = _profileLinkTarget.ToString();
			
			// #99912 Add hidden input to determine whether search script can be found in searchresult.aspx
			
			if (HttpContext.Current != null && HttpContext.Current.Request != null)
			{
				// The hidden ecmsearchpage input holds the executing page's file name with the
				// board id appended directly, with no separator: for a path ending in forum.aspx
				// and BoardID 12 the value is "forum.aspx12". It is written only when an HTTP
				// context and request exist.
				_DisplayText.Append("<input type=\"hidden\" name=\"ecmsearchpage\" id=\"ecmsearchpage\" value=\"" + System.IO.Path.GetFileName(HttpContext.Current.Request.CurrentExecutionFilePath) + BoardID.ToString() + "\" size=\"30\" maxlength=\"32\" />");
			}
			
			if (cdEditor != null) 
            {
                // The content designer editor starts hidden for every mode; only the posting
                // branches and the private-message form switch it back on when they render an
                // editor.
                cdEditor.Visible = false;
            }

			// Each case appends to _DisplayText; any mode not listed, including an empty one,
			// falls to default, which renders through GetBoardString with the language id.
			switch (_displaymode)
			{
				case "search":
					long forumID = 0;
					string optionDisplayText = "";
					if (_Board == null)
					{
						// _Board is fetched only when not already loaded; if GetBoard returns null
						// the search form is still drawn, only without a forum list or a
						// stylesheet link.
						_Board = Connection.GetBoard(GetBoardID);
					}
					if (_Board != null)
					{
						_boardID = _Board.Id;
						// The board's categories and forums are cached in _Category and _Forum so
						// NavLinks and the forum drop-down below can use them.
						_Category = _Board.Categories;
						_Forum = _Board.Forums;
						if (!string.IsNullOrEmpty(_stylesheet))
						{
							// Assigning to _Board.StyleSheet changes the loaded board object
							// itself, so anything that reads _Board later in this request sees the
							// web form's stylesheet.
							_Board.StyleSheet = _stylesheet; // stylesheet defined in web form will override the board's setting
						}
						_DisplayText.Append("<link href=\"" + Connection.api.SitePath + _Board.StyleSheet + "\" rel=\"stylesheet\" type=\"text/css\" />");
					}

					// NavLinks is called only after _Board, _Category and _Forum have been
					// refreshed above.
					NavLinks();
					_DisplayText.Append("	<table class=\"content ekContent\" cellspacing=\"1\" cellpadding=\"0\" >" + Environment.NewLine);
					_DisplayText.Append("		<tr>" + Environment.NewLine);
					_DisplayText.Append("			<td class=\"header1\" colspan=\"2\"></td>" + Environment.NewLine);
					_DisplayText.Append("		</tr>" + Environment.NewLine);
					_DisplayText.Append("		<tr>" + Environment.NewLine);
					_DisplayText.Append("			<td class=\"postheader ekPostHeaderSearch\" colspan=\"2\">" + Environment.NewLine);
					_DisplayText.Append("				<select id=\"eklistForum\" name=\"eklistForum\">" + Environment.NewLine);
					// Option value 0 stands for all forums; it is never marked selected, so when
					// no forum id above zero matches, the browser shows this first option.
					_DisplayText.Append("				<option value=\"0\">" + this.Connection.api.EkMsgRef.GetMessageForLanguage("lbl all forums", LanguageID) + "</option>" + Environment.NewLine);
					if (_Forum != null)
					{
						// The forum to preselect comes first from a posted eklistForum, then from
						// the forum query value, then from _forumID. Convert.ToInt64 throws
						// FormatException for a non-numeric value in either source, and the lookup
						// happens only when the board has forums.
						if (Context.Request.Form["eklistForum"] != null)
						{
							forumID = Convert.ToInt64(Context.Request.Form["eklistForum"]);
						}
						else if ((Context.Request.QueryString["forum"]) != null)
						{
							forumID = Convert.ToInt64(Context.Request.QueryString["forum"]);
						}
						else
						{
							forumID = _forumID;
						}
						for (int BoardIndex = 0; BoardIndex < _Forum.Length; BoardIndex++)
						{
							_DisplayText.Append("				<option value=\"" + _Forum[BoardIndex].Id + "\" ");
							// Only a positive id can mark an option, so a forumID of 0 or below
							// selects nothing. With forums 4, 7 and 9 and eklistForum=7 posted,
							// only the option for 7 carries selected="selected".
							if (forumID > 0)
							{
								if (_Forum[BoardIndex].Id == forumID)
								{
									_DisplayText.Append(" selected=\"selected\" ");
								}
							}
							_DisplayText.Append(" >" + _Forum[BoardIndex].ForumName + "</option>" + Environment.NewLine);
						}
					}
					_DisplayText.Append("				</select>" + Environment.NewLine);

					int showOrder = 0;
					// showOrder is read only from the posted form, so a first visit keeps 0, which
					// preselects "match all". The option values are 1 for any word, 0 for all
					// words and 2 for the exact phrase; a posted value outside these selects none.
					if (Context.Request.Form["eklistSearchWath"] != null)
					{
						showOrder = Convert.ToInt32(Context.Request.Form["eklistSearchWath"]);
					}
					_DisplayText.Append("				<select id=\"eklistSearchWath\" name=\"eklistSearchWath\"><option value=\"1\" " + (showOrder == 1 ? "selected=\"selected\" " : "") + ">" + this.Connection.api.EkMsgRef.GetMessageForLanguage("lbl match any", LanguageID) + "</option><option value=\"0\" " + (showOrder == 0 ? "selected=\"selected\" " : "") + ">" + this.Connection.api.EkMsgRef.GetMessageForLanguage("lbl match all", LanguageID) + "</option><option value=\"2\" " + (showOrder == 2 ? "selected=\"selected\" " : "") + ">" + this.Connection.api.EkMsgRef.GetMessageForLanguage("lbl match exact", LanguageID) + "</option></select>" + Environment.NewLine);

					_DisplayText.Append("			</td>" + Environment.NewLine);
					_DisplayText.Append("		</tr>" + Environment.NewLine);
					_DisplayText.Append("		<tr>" + Environment.NewLine);
					_DisplayText.Append("			<td class=\"postheader ekPostHeaderSearch\" colspan=\"2\">" + Environment.NewLine);
					_DisplayText.Append("<input type=\"text\" id=\"txtSearchString\" onkeypress=\"return ValidateKey(event);\" name=\"txtSearchString\" style=\"width:350px;\" ");

					// The search box is refilled from the posted text, else from the sterms query
					// value, and is HTML-encoded before going into the value attribute so quotes
					// and angle brackets are written as entities.
					if (Context.Request.Form["txtSearchString"] != null)
					{
						optionDisplayText = Context.Request.Form["txtSearchString"].ToString();
					}
					else if ((Context.Request.QueryString["sterms"]) != null)
					{
						optionDisplayText = Context.Request.QueryString["sterms"].ToString();
					}
					_DisplayText.Append(" value=\"" + Jallavik.Cms.Common.EkFunctions.HtmlEncode(optionDisplayText) + "\" ");
					_DisplayText.Append(" />" + Environment.NewLine);
					
					// New script to accommodate the forum search script.
					_DisplayText.Append("               <input id=\"hdnSearchText\" name=\"hdnSearchText\" type=\"hidden\" />");
					// UpdateString rewrites the typed terms so every '<' is followed by a space:
					// it first collapses "< " to "<" and then expands every "<" to "< ". Typing
					// "a<b" gives "a< b", and "a< b" stays "a< b" instead of gaining a second
					// space. The result is written back into the box and copied into
					// hdnSearchText.
					StringBuilder forumSearchScript = null;
					forumSearchScript = new StringBuilder();
					forumSearchScript.Append("<script type=\"text/javascript\" language=\"javascript\">" + Environment.NewLine);
					forumSearchScript.Append("<!-- " + Environment.NewLine);
					forumSearchScript.Append("function UpdateString(){" + Environment.NewLine);
					forumSearchScript.Append("     var hiddenText = document.getElementById('hdnSearchText');" + Environment.NewLine);
					forumSearchScript.Append("     var searchText = document.getElementById('txtSearchString');" + Environment.NewLine);
					forumSearchScript.Append("     var updateText = searchText.value;" + Environment.NewLine);
					forumSearchScript.Append("     if(updateText.indexOf('< ') != -1)" + Environment.NewLine);
					forumSearchScript.Append("     {" + Environment.NewLine);
					forumSearchScript.Append("        updateText = updateText.replace(/< /gi, '<');" + Environment.NewLine);
					forumSearchScript.Append("     }" + Environment.NewLine);
					forumSearchScript.Append("     if(updateText.indexOf('<') != -1)" + Environment.NewLine);
					forumSearchScript.Append("     {" + Environment.NewLine);
					forumSearchScript.Append("         updateText = updateText.replace(/</gi, '< ');" + Environment.NewLine);
					forumSearchScript.Append("     }" + Environment.NewLine);
					forumSearchScript.Append("     searchText.value = updateText;" + Environment.NewLine);
					forumSearchScript.Append("     hiddenText.value = updateText;" + Environment.NewLine);
					forumSearchScript.Append("     }" + Environment.NewLine);
					// ValidateKey acts only on Enter (keyCode 13): it runs the same steps as the
					// search button and returns false, which keeps the browser from submitting the
					// form; other keys return nothing and type normally.
					forumSearchScript.Append("function ValidateKey(item){" + Environment.NewLine);
					forumSearchScript.Append("     if (item.keyCode==13) {" + Environment.NewLine);
					forumSearchScript.Append("         UpdateString();" + Environment.NewLine);
					// ClearTaxonomySearch appears in the Enter-key script only when ShowCategories
					// is set, matching the button variant chosen below.
					if (this.ShowCategories)
					{
						forumSearchScript.Append("         ClearTaxonomySearch();" + Environment.NewLine);
					}
					forumSearchScript.Append("         __LoadForumSearchResult(EkForumSearch.getArguements(),'control=__forumsearchresult&__ecmcurrentpage=1');" + Environment.NewLine);
					forumSearchScript.Append("         return false;" + Environment.NewLine);
					forumSearchScript.Append("     }" + Environment.NewLine);
					forumSearchScript.Append("}" + Environment.NewLine);
					forumSearchScript.Append("//-->" + Environment.NewLine);
					forumSearchScript.Append("</script>" + Environment.NewLine);
					// Register the above just before End Form
					Page.ClientScript.RegisterStartupScript(typeof(Page), "ToggleView", forumSearchScript.ToString());
					
					// The two buttons differ only in whether ClearTaxonomySearch runs before the
					// search request; both ask for page 1 and target the __forumsearchresult
					// container written at the end of this case. The &amp; in the attribute
					// reaches the handler as a plain &.
					if (this.ShowCategories)
					{
						_DisplayText.Append("				<input type=\"button\" onclick=\"UpdateString();ClearTaxonomySearch();__LoadForumSearchResult(EkForumSearch.getArguements(),'control=__forumsearchresult&amp;__ecmcurrentpage=1');\" id=\"btnSearch\" name=\"btnSearch\" class=\"pbutton\" value=\"" + this.Connection.api.EkMsgRef.GetMessageForLanguage("generic search", LanguageID) + "\" />" + Environment.NewLine);
					}
					else
					{
						_DisplayText.Append("				<input type=\"button\" onclick=\"UpdateString();__LoadForumSearchResult(EkForumSearch.getArguements(),'control=__forumsearchresult&amp;__ecmcurrentpage=1');\" id=\"btnSearch\" name=\"btnSearch\" class=\"pbutton\" value=\"" + this.Connection.api.EkMsgRef.GetMessageForLanguage("generic search", LanguageID) + "\" />" + Environment.NewLine);
					}
					_DisplayText.Append("			</td>" + Environment.NewLine);
					_DisplayText.Append("		</tr>" + Environment.NewLine);
					_DisplayText.Append("	</table>" + Environment.NewLine);
					// ecmSelTaxCategory and ecmTaxonomySearch are empty hidden fields for client
					// script to fill; they are written on every search page whether or not
					// categories are shown.
					_DisplayText.Append("<input type=\"hidden\" name=\"ecmSelTaxCategory\" id=\"ecmSelTaxCategory\" />");
					_DisplayText.Append("<input type=\"hidden\" name=\"ecmTaxonomySearch\" id=\"ecmTaxonomySearch\" />");
					// Put categories(Taxonomy) below search result block.
					if (this.ShowCategories)
					{
						//taxonomy categories
						_DisplayText.Append("<div class=\"jallavikSearch\">");
						// The category filter markup starts hidden, with display:none on both the
						// toggle paragraph and the fieldset, and divTreePane is left empty for
						// client script to fill.
						_DisplayText.Append("<div class=\"searchWrapper\">");
						_DisplayText.Append("<p id=\"JallavikCategorySearchToggle\" style=\"display:none;cursor:pointer;cursor:hand\" onclick=\"JallavikToggleCategorySearch();\">Filter by Category</p>");
						_DisplayText.Append(Environment.NewLine);
						_DisplayText.Append("<fieldset id=\"JallavikCategorySearch\" style=\"display:none;\">");
						_DisplayText.Append(Environment.NewLine);
						_DisplayText.Append("<legend>");
						_DisplayText.Append("Categories");
						_DisplayText.Append(Environment.NewLine);
						_DisplayText.Append("</legend>");
						_DisplayText.Append(Environment.NewLine);
						_DisplayText.Append(Environment.NewLine);
						_DisplayText.Append("<div id =\"divCategory\">");
						_DisplayText.Append(Environment.NewLine);
						_DisplayText.Append("<div id =\"divTreePane\">");
						_DisplayText.Append(Environment.NewLine);
						_DisplayText.Append("</div>");
						_DisplayText.Append(Environment.NewLine);
						_DisplayText.Append("</div>");
						_DisplayText.Append(Environment.NewLine);
						_DisplayText.Append("</fieldset>");
						_DisplayText.Append("</div>");
						_DisplayText.Append("</div>");
					}

					// A Div for the search result
					_DisplayText.Append("<div id=\"__forumsearchresult\" class=\"searchResults\"> </div>");
					// The case ends with an empty result container; the search itself is requested
					// later by __LoadForumSearchResult on the client, so no query runs on the
					// server in this call.
					break;
				case "managenotification":
					// Notification deletion happens only on a postback detected by
					// CheckForPostback. Each form key is lower-cased and kept whole when it starts
					// with b_, f_ or t_, and matches are joined with commas: posted keys "B_3",
					// "t_9" and "submit" give "b_3,t_9". An empty list is still added when nothing
					// matches.
					if (CheckForPostback())
					{
						string delNotificationList = "";
						CustomAttributeData.Add(iAttNdx++, "delnotify", true);
						int iKeys = 0;
						
						while (iKeys < Context.Request.Form.Count)
						{
							string formValue = Context.Request.Form.Keys[iKeys].ToLower();
							if (formValue.IndexOf("b_") == 0 || formValue.IndexOf("f_") == 0 || formValue.IndexOf("t_") == 0)
							{
								if (delNotificationList.Length > 0)
								{
									delNotificationList += "," + formValue; // Append it to the string
								}
								else
								{
									delNotificationList = formValue; // just set it to the string
								}
							}
							iKeys++;
						}
						CustomAttributeData.Add(iAttNdx++, "delnotifylist", delNotificationList);
					}
					// GetBoardString renders the mode from the attribute list; because the list
					// goes by ref, the stylesheet test that follows sees any entry the call added
					// or changed.
					_DisplayText.Append(Connection.GetBoardString(GetBoardID, ClientID, _displaymode, _urlpath, Context.Request.QueryString, ref CustomAttributeData, EnableThreadRating, Page));
					// The link goes after the board markup. The Stylesheet property wins when it
					// is non-empty and the file exists on disk under the site path; otherwise the
					// stylesheet attribute's value is used, so a Stylesheet naming a missing file
					// falls back to the attribute. Every GetBoardString call in this switch is
					// followed by the same block.
					if (CustomAttributeData["stylesheet"].DoesAtrributeExist)
					{
						if (Stylesheet != string.Empty && File.Exists(HttpContext.Current.Server.MapPath(Connection.api.SitePath + Stylesheet)))
						{
							_DisplayText.Append("<link href=\"" + Connection.api.SitePath + Stylesheet + "\" rel=\"stylesheet\" type=\"text/css\" />");
						}
						else
						{
							_DisplayText.Append("<link href=\"" + Connection.api.SitePath + Convert.ToString(CustomAttributeData["stylesheet"].Value) + "\" rel=\"stylesheet\" type=\"text/css\" />");
						}
					}
					break;
				case "notification":
					// n_type stays None on a postback that posts neither an unsubscribe field nor
					// a notification type.
					EkEnumeration.NotificationType n_type = EkEnumeration.NotificationType.None; 
					CustomAttributeData.Add(iAttNdx++, "LanguageID", LanguageID);
					if (Page.IsPostBack)
					{
						// An unsubscribe field takes precedence over a chosen type. Enum.Parse
						// accepts a member name or a number; an unknown posted value makes it
						// throw ArgumentException.
						if (Page.Request.Form["ekunsub"] != null)
						{
							n_type = EkEnumeration.NotificationType.Unsubscribe;
						}
						else if (Page.Request.Form["eknotificationtypes"] != null)
						{
							n_type = (EkEnumeration.NotificationType)Enum.Parse(typeof(EkEnumeration.NotificationType), Page.Request.Form["eknotificationtypes"]);
						}
						// On postback the watch is saved and the resulting markup appended; on a
						// first visit only the subscription form is rendered. Neither branch adds
						// a stylesheet link.
						_DisplayText.Append(Connection.AddWatchForUser(GetBoardID, _urlpath, Connection.UserID(), _objectid, _objecttype, n_type, Context.Request.QueryString, true, CustomAttributeData));
					}
					else
					{
						_DisplayText.Append(Connection.GetSubscriptionString(GetBoardID, _urlpath, _objectid, _objecttype, Context.Request.QueryString, true, CustomAttributeData));
					}
					break;
				case "topic":
					CustomAttributeData.Add(iAttNdx++, "topicid", _topicID);
					CustomAttributeData.Add(iAttNdx++, "currentpage", _currentpage);
					CustomAttributeData.Add(iAttNdx++, "sortby", _sortby);
					CustomAttributeData.Add(iAttNdx++, "messageid", _messageID);
					CustomAttributeData.Add(iAttNdx++, "quickselect", _EnableForumQuickSelect);
					CustomAttributeData.Add(iAttNdx++, "LanguageID", LanguageID);
					//Threaded discussion forum control displays top hundred topics for a given group. 
					//So I made it configurable by assigning pagesize property.
					if (_ipagesize > 0)
					{
						// Only a positive _ipagesize adds the pagesize entry; zero or a negative
						// value leaves it out of the list.
						CustomAttributeData.Add(iAttNdx++, "pagesize", _ipagesize);
					}
					_DisplayText.Append(Connection.GetBoardString(GetBoardID, ClientID, _displaymode, _urlpath, Context.Request.QueryString, ref CustomAttributeData, EnableThreadRating, Page));
					if (CustomAttributeData["stylesheet"].DoesAtrributeExist)
					{
						if (Stylesheet != string.Empty && File.Exists(HttpContext.Current.Server.MapPath(Connection.api.SitePath + Stylesheet)))
						{
							_DisplayText.Append("<link href=\"" + Connection.api.SitePath + Stylesheet + "\" rel=\"stylesheet\" type=\"text/css\" />");
						}
						else
						{
							_DisplayText.Append("<link href=\"" + Connection.api.SitePath + Convert.ToString(CustomAttributeData["stylesheet"].Value) + "\" rel=\"stylesheet\" type=\"text/css\" />");
						}
					}
					break;
				case "deletetopic":
					CustomAttributeData.Add(iAttNdx++, "topicid", _topicID);
					// Adding LanguageID here also means the closing block sets the request's
					// content language from this value instead of restoring m_langIDBak; the same
					// holds for every mode that adds it.
					CustomAttributeData.Add(iAttNdx++, "LanguageID", LanguageID);
					_DisplayText.Append(Connection.GetBoardString(GetBoardID, ClientID, _displaymode, _urlpath, Context.Request.QueryString, ref CustomAttributeData, EnableThreadRating, Page));
					if (CustomAttributeData["stylesheet"].DoesAtrributeExist)
					{
						if (Stylesheet != string.Empty && File.Exists(HttpContext.Current.Server.MapPath(Connection.api.SitePath + Stylesheet)))
						{
							_DisplayText.Append("<link href=\"" + Connection.api.SitePath + Stylesheet + "\" rel=\"stylesheet\" type=\"text/css\" />");
						}
						else
						{
							_DisplayText.Append("<link href=\"" + Connection.api.SitePath + Convert.ToString(CustomAttributeData["stylesheet"].Value) + "\" rel=\"stylesheet\" type=\"text/css\" />");
						}
					}
					break;
				case "approvetopic":
					CustomAttributeData.Add(iAttNdx++, "topicid", _topicID);
					CustomAttributeData.Add(iAttNdx++, "forumid", _forumID);
					CustomAttributeData.Add(iAttNdx++, "LanguageID", LanguageID);
					_DisplayText.Append(Connection.GetBoardString(GetBoardID, ClientID, _displaymode, _urlpath, Context.Request.QueryString, ref CustomAttributeData, EnableThreadRating, Page));
					if (CustomAttributeData["stylesheet"].DoesAtrributeExist)
					{
						if (Stylesheet != string.Empty && File.Exists(HttpContext.Current.Server.MapPath(Connection.api.SitePath + Stylesheet)))
						{
							_DisplayText.Append("<link href=\"" + Connection.api.SitePath + Stylesheet + "\" rel=\"stylesheet\" type=\"text/css\" />");
						}
						else
						{
							_DisplayText.Append("<link href=\"" + Connection.api.SitePath + Convert.ToString(CustomAttributeData["stylesheet"].Value) + "\" rel=\"stylesheet\" type=\"text/css\" />");
						}
					}
					break;
				case "forum":
					CustomAttributeData.Add(iAttNdx++, "forumid", _forumID);
					CustomAttributeData.Add(iAttNdx++, "currentpage", _currentpage);
					CustomAttributeData.Add(iAttNdx++, "sortby", _sortby);
					CustomAttributeData.Add(iAttNdx++, "LanguageID", LanguageID);
					//Threaded discussion forum control displays top hundred topics for a given group. 
					//So I made it configurable by assigning pagesize property.
					if (_ipagesize > 0)
					{
						CustomAttributeData.Add(iAttNdx++, "pagesize", _ipagesize);
					}
					// This mode, like reportmessage and default, uses the GetBoardString overload
					// that also takes LanguageID.
					_DisplayText.Append(Connection.GetBoardString(GetBoardID, ClientID, _displaymode, _urlpath, Context.Request.QueryString, ref CustomAttributeData, EnableThreadRating, Page, LanguageID));
					if (CustomAttributeData["stylesheet"].DoesAtrributeExist)
					{
						if (Stylesheet != string.Empty && File.Exists(HttpContext.Current.Server.MapPath(Connection.api.SitePath + Stylesheet)))
						{
							_DisplayText.Append("<link href=\"" + Connection.api.SitePath + Stylesheet + "\" rel=\"stylesheet\" type=\"text/css\" />");
						}
						else
						{
							_DisplayText.Append("<link href=\"" + Connection.api.SitePath + Convert.ToString(CustomAttributeData["stylesheet"].Value) + "\" rel=\"stylesheet\" type=\"text/css\" />");
						}
					}
					break;
				case "postedit":
				case "postreply":
				case "postdelete":
				case "postnewtopic":
					// For the four posting modes a postback is treated as a submission: bnewtopic
					// starts as Page.IsPostBack and decides between saving and drawing the form.
					bool bnewtopic = Page.IsPostBack;
					bool bbWarn = false;
					bool bacceptterms = false;
					EkTask emsg = new EkTask();
					string strMessage = "";
					
					// A banned IP address skips the terms lookup, every save path and the delete,
					// and ends with the ban message in the form.
					bbWarn = Connection.IsIPBanned(GetBoardID);

					// For a signed-in caller, a posted acceptterms field records acceptance and
					// sets bnewtopic to false, so the request that accepts the terms only redraws
					// the form and the post is made on the next submit. Without that field,
					// acceptance is read back from HasAcceptedTerms().
					if (!bbWarn && Connection.api.RequestInformationRef.CallerId > 0)
					{
						if (Context.Request != null && Context.Request.Form != null && Context.Request.Form["acceptterms"] != null)
						{
							Connection.HasAcceptedTerms(true);
							bacceptterms = true;
							bnewtopic = false;
						}
						else
						{
							bacceptterms = Connection.HasAcceptedTerms();
						}
					}

					// Anonymous callers, with CallerId 0, are always treated as having accepted
					// the terms.
					if (Connection.api.RequestInformationRef.CallerId == 0)
					{
						bacceptterms = true;
					}
					// Submission path. When it runs it ends at the break after the inner switch,
					// so no form markup is drawn on a posting postback. postdelete has no case in
					// the inner switch, so a postdelete postback does nothing here; deletion runs
					// only on a non-postback request further down.
					if (bnewtopic && !bbWarn)
					{
						switch (_displaymode)
						{
							case "postedit":
								// Saving an edit: the board is loaded if needed, the stored
								// message is fetched, and its description is copied to strMessage
								// before anything is checked.
								if (_Board == null)
								{
									_Board = Connection.GetBoard(GetBoardID);
								}
								if (!string.IsNullOrEmpty(_stylesheet))
								{
									_Board.StyleSheet = _stylesheet; // stylesheet defined in web form will override the board's setting
								}
								_DisplayText.Append("<link href=\"" + Connection.api.SitePath + _Board.StyleSheet + "\" rel=\"stylesheet\" type=\"text/css\" />");
								emsg = Connection.GetMessage(_messageID);
								if (emsg != null)
								{
									strMessage = emsg.Description;
								}
								// Before the update the message gets the URL path, the HTTP_HOST
								// value, the REMOTE_ADDR value and the attachment list; _topicID
								// is taken from the message so the permission load, the taxonomy
								// step and the redirect all use the edited message's topic.
								emsg.URLpath = _urlpath;
								// to add host url in MSG
								emsg.HostURL = Context.Request.ServerVariables["HTTP_HOST"];
								emsg.CommentURI = Context.Request.ServerVariables["REMOTE_ADDR"].ToString();
								emsg.FileAttachments = ObtainFileAttachmentInfo();
								_topicID = emsg.ContentID;

								// code added to take care of content permission
								if (iLanguage == -1)
								{
									// With iLanguage at -1 the language is looked up from the
									// topic id; either way permissions are loaded for the topic in
									// the language that ends up in iLanguage.
									iLanguage = Connection.contentapi.EkContentRef.GetLanguageByTopicID(_topicID);
									security_data = Connection.LoadPerm(_topicID, "content", iLanguage);
								}
								else
								{
									security_data = Connection.LoadPerm(_topicID, "content", iLanguage);
								}

								// code added to take care of content permission
								if (((_Board.RequireAuthentication && (Connection.api.UserId > 0) && security_data.IsReadOnlyLib) || !_Board.RequireAuthentication) && GetBoardID > 0 && !(!bacceptterms && (_Board.TermsAndConditions.Trim().Length > 0 || bacceptterms))
									&& (Connection.api.IsAdmin() || (!ForumLocked && security_data.CanAddToImageLib) || emsg.CreatedByUserID == loggedInUserID))
								{
                                    // Reached only when the board's authentication rule, a board
                                    // id above 0, the terms and the edit right all pass. The terms
                                    // part !(!bacceptterms && (terms non-empty || bacceptterms))
                                    // reduces to bacceptterms or blank terms. The edit right is
                                    // admin, or an unlocked forum with CanAddToImageLib, or being
                                    // the author. The new body is run through FilterPostedHtml
                                    // with the board's AcceptedHTML.
                                    emsg.Description = FilterPostedHtml(Context.Request.Form[GetEditorFieldName()], _Board.AcceptedHTML);

									// Moderation follows the first forum's ModerateComments. If it
									// is on and the user has neither IsAdmin nor CanAddToImageLib,
									// the edit goes back to pending and the topic's content state
									// is set to "I"; otherwise it is marked posted and the topic
									// approved. States are stored as the enum's underlying number
									// in text, since GetHashCode on an enum returns that value.
									if (_Board.Forums[0].ModerateComments && (!security_data.IsAdmin) && (!security_data.CanAddToImageLib))
									{
										emsg.State = EkEnumeration.TaskState.postPendSet.GetHashCode().ToString();
										Connection._api.EkContentRef.SetContentState(_topicID, "I");
									}
									else
									{
										emsg.State = EkEnumeration.TaskState.postPosted.GetHashCode().ToString();
										Connection._api.EkContentRef.ApproveTopic(_topicID);
									}
									// UpdateTask saves the message in iLanguage, the topic's view
									// data is refreshed, and the topic summary is rebuilt from the
									// new description by ContentAPI.AutoSummary.
									emsg.UpdateTask(iLanguage);
									emsg.UpdateDiscussionTopicViews(false);
									// to update TopicSummary.
									Connection.contentapi.EkContentRef.UpdateTopicSummary(_topicID, ContentAPI.AutoSummary(emsg.Description));
									// to Update Taxonomy, if exists for the given forum
									if (Connection.contentapi.EkContentRef.TaxonomyExistsOnFolder(_Board.Id ))
									{
										// create TaxonomyContentRequest object and call AddTaxonomyItem()
										TaxonomyContentRequest requestByCategorySelection = new TaxonomyContentRequest();
										// Categories are added only when the board's folder has
										// taxonomy and the form posted ekcategoryselection;
										// without that field AddTaxonomyItem is not called.
										requestByCategorySelection.ContentId = _topicID;
										requestByCategorySelection.TaxonomyList = Page.Request.Form["ekcategoryselection"];
										if (requestByCategorySelection.TaxonomyList != null)
										{ 
											Connection.contentapi.AddTaxonomyItem(requestByCategorySelection); 
										}
									}

									// Response.Redirect with false does not end the response, so
									// this method keeps running: both breaks, the Text assignment
									// and the language step still execute, and the redirect goes
									// out together with whatever markup was built.
									Context.Response.Redirect(_urlpath + geturlstring(new string[] { _dynamicGroupParam , _dynamicForumParam, _dynamicThreadParam, "m", "u", "objectid", "objecttype", "page", "tellara", "pm", "topicstarter" }, new string[] { "posts", "", emsg.ContentID.ToString() }, _urlparams), false);
								}
								break;
							case "postreply":
								// Saving a reply: GetTopicForEdit returns a board whose first
								// forum and first topic describe the topic being answered, and
								// these are indexed at position 0 without checks below.
								_Board = Connection.GetTopicForEdit(_topicID, LanguageID);
								if (!string.IsNullOrEmpty(_stylesheet))
								{
									_Board.StyleSheet = _stylesheet; // stylesheet defined in web form will override the board's setting
								}
								_DisplayText.Append("<link href=\"" + Connection.api.SitePath + _Board.StyleSheet + "\" rel=\"stylesheet\" type=\"text/css\" />");
								
								// code added to take care of content permission
								if (iLanguage == -1)
								{
									// With iLanguage at -1 the reply takes the loaded topic's
									// language before permissions are loaded.
									iLanguage = _Board.Forums[0].Topics[0].LanguageId;
									security_data = Connection.LoadPerm(_topicID, "content", iLanguage);
								}
								else
								{
									security_data = Connection.LoadPerm(_topicID, "content", iLanguage);
								}
								
								// code added to take care of content permission
								if (((_Board.RequireAuthentication && (Connection.api.UserId > 0) && security_data.IsReadOnlyLib) || !_Board.RequireAuthentication) && GetBoardID > 0 && !(!bacceptterms && (_Board.TermsAndConditions.Trim().Length > 0 || bacceptterms)))
								{
									// The reply is saved only when the authentication rule, a
									// board id above 0 and the terms check pass as for edits;
									// there is no lock or author test here. GetMessageRef supplies
									// a fresh message whose language is the request's content
									// language when positive, else the default content language.
									emsg = Connection.GetMessageRef();
									if (Connection.api.ContentLanguage > 0)
									{
										emsg.ContentLanguage = Connection.api.ContentLanguage;
										emsg.LanguageID = Connection.api.ContentLanguage;
									}
									else
									{
										emsg.ContentLanguage = Connection.api.DefaultContentLanguage;
										emsg.LanguageID = Connection.api.DefaultContentLanguage;
									}
									// The title joins board, forum and decoded topic title with "
									// : ", so a topic title "Refund &amp; returns" in forum
									// "Billing" of board "Support" becomes "Support : Billing :
									// Refund & returns".
									emsg.ContentTitle = _Board.Name + " : " + _Board.Forums[0].Name + " : " + HttpContext.Current.Server.HtmlDecode(_Board.Forums[0].Topics[0].Title);
									emsg.ContentID = _topicID;
									// Added for bug UCCIL00017185
									emsg.AssignedByUserID = Connection.api.UserId.ToString();
									emsg.CreatedByUserID = Connection.api.UserId;
									emsg.DateCreated = DateTime.UtcNow.ToLongDateString() + " " + DateTime.UtcNow.ToLongTimeString();
									emsg.TaskTypeID = Convert.ToInt64(EkEnumeration.TaskType.topicPost.GetHashCode());
									// A reply is pending when the first forum is moderated and the
									// user lacks both CanAddToImageLib and IsAdmin. Pending
									// replies store a negated parent: a pending reply to message
									// 42 gets ParentID -42, one with no message id gets -1, while
									// an approved reply keeps 42, or 0.
									if (_Board.Forums[0].ModerateComments && (!security_data.CanAddToImageLib) && (!security_data.IsAdmin))
									{
										emsg.State = EkEnumeration.TaskState.postPendSet.GetHashCode().ToString();
										if (_messageID == 0)
										{
											emsg.ParentID = -1;
										}
										else
										{
											emsg.ParentID = _messageID * -1;
										}
									}
									else
									{
										emsg.State = EkEnumeration.TaskState.postPosted.GetHashCode().ToString();
										emsg.ParentID = _messageID;
									}
									emsg.URLpath = _urlpath;
									// to add host url in MSG
									emsg.HostURL = Context.Request.ServerVariables["HTTP_HOST"];
									emsg.Description = FilterPostedHtml(Context.Request.Form[GetEditorFieldName()], _Board.AcceptedHTML);
									emsg.TaskTitle = "TopicReply";
									emsg.ImpersonateUser = true;
									// A posted ekanon field, from the checkbox or from the hidden
									// field written for signed-out users, makes the display name
									// "Anonymous"; otherwise an empty display name is stored.
									if (Context.Request.Form["ekanon"] != null) 
									{
										emsg.CommentDisplayName = "Anonymous";
									}
									else
									{
										emsg.CommentDisplayName = "";
									}
									emsg.CommentEmail = "";
									emsg.CommentURI = Context.Request.ServerVariables["REMOTE_ADDR"].ToString();
									emsg.FileAttachments = ObtainFileAttachmentInfo();
									// CurrentReplyCount comes from the loaded topic before AddTask
									// saves the message in iLanguage; the topic's view data is
									// refreshed afterwards.
									emsg.CurrentReplyCount = _Board.Forums[0].Topics[0].Replies;
									emsg.AddTask(iLanguage);
									//UCCIL00018862 - Threaded Discussion - Last Post is not updated after a response post.
									//By Assigning lastreplydate to the same date as datecreated. By default discussionthreadview's lastreplydate was given a minimum date value.
									//and Whenever you refresh a page only then it gets updated to required datecreated.
									emsg.UpdateDiscussionTopicViews(false);
									// A pending reply is not redirected: the postreply view is
									// rendered through GetBoardString with the new topic and
									// message ids and postback set to true. An approved reply
									// redirects back to the topic's posts.
									if (emsg.State == EkEnumeration.TaskState.postPendSet.GetHashCode().ToString())
									{
										// to ADD urlpath in MSG
										// send email to approvers
										CustomAttributeData.Add(iAttNdx++, "topicid", emsg.ContentID.ToString());
										CustomAttributeData.Add(iAttNdx++, "messageid", emsg.Id.ToString());
										CustomAttributeData.Add(iAttNdx++, "postback", true);
										CustomAttributeData.Add(iAttNdx++, "LanguageID", LanguageID);
										_DisplayText.Append(Connection.GetBoardString(GetBoardID, ClientID, _displaymode, _urlpath, Context.Request.QueryString, ref CustomAttributeData, EnableThreadRating, Page));
									}
									else
									{
										this.Context.Response.Redirect(_urlpath + geturlstring(new string[] { _dynamicGroupParam, _dynamicForumParam, _dynamicThreadParam, "m", "u", "objectid", "objecttype", "page", "tellara", "pm", "topicstarter" }, new string[] { "posts", "", emsg.ContentID.ToString(), "", "", "", "", "-1", "" }, _urlparams), false);
									}
								}
								break;
							case "postnewtopic":
								// Saving a new topic: GetForum returns a board whose first forum
								// is the target forum. The terms test is the same as for edits and
								// replies.
								_Board = Connection.GetForum(_forumID);
								if (!string.IsNullOrEmpty(_stylesheet))
								{
									_Board.StyleSheet = _stylesheet; // stylesheet defined in web form will override the board's setting
								}
								_DisplayText.Append("<link href=\"" + Connection.api.SitePath + _Board.StyleSheet + "\" rel=\"stylesheet\" type=\"text/css\" />");
								if ((GetBoardID > 0) && !(!bacceptterms && (_Board.TermsAndConditions.Trim().Length > 0 || bacceptterms)))
								{
									// Folder permissions on the forum decide posting. A non-admin
									// in a locked forum, or without CanAdd, gets nothing: this
									// break leaves the inner switch and the outer break follows,
									// so no topic is added and no form is drawn.
									security_data = Connection.LoadPerm(_forumID, "folder");

									if (!Connection.api.IsAdmin() && (_Board.Forums[0].LockForum || !security_data.CanAdd))
									{
										// code added to take care of folder permission
										break;
									}
									else
									{
										string csubj = "";
										bool curapp = false;
										// curapp is true, meaning posted at once, when the forum
										// is not moderated or the user has IsAdmin or
										// CanAddToImageLib; otherwise the new topic starts
										// pending.
										if (((!_Board.Forums[0].ModerateComments)) || (_Board.Forums[0].ModerateComments && (security_data.IsAdmin || security_data.CanAddToImageLib)))
										{
											curapp = true;
										}
										// The subject runs through ReplaceWordsForBoardPosts for
										// this board. The ekpostsubject field must be posted; if
										// it is missing, ToString on null throws
										// NullReferenceException.
										csubj = Connection.ReplaceWordsForBoardPosts(Context.Request.Form["ekpostsubject"].ToString(), GetBoardID);

										if (iLanguage == -1)
										{
											 iLanguage = Connection.api.DefaultContentLanguage;
										}

										long attachedObjectId = -1;

										// attachedObjectId is used only by the group overload of
										// AddTopic: DefaultObjectID when the object is static,
										// otherwise GetObjectParameter.
										if (ObjectStatic)
										{
											attachedObjectId = DefaultObjectID;
										}
										else
										{
											attachedObjectId = GetObjectParameter();
										}

										// Only admins, or users with CanAddToImageLib in an
										// unlocked forum, can set a priority; everyone else gets
										// 0. ektopicgrp goes through Convert.ToInt32, so a
										// non-numeric value throws. A value above 0, such as the
										// radio values 1 or 2 written by the form below, becomes a
										// DiscussionObjPriority through Enum.ToObject; 0 or less
										// passes 0.
										if (Connection.api.IsAdmin() || ((!_Board.Forums[0].LockForum) && security_data.CanAddToImageLib))
										{
											if (Context.Request.Form["ektopicgrp"] != null)
											{
												if (Convert.ToInt32(Context.Request.Form["ektopicgrp"]) > 0)
												{
													// Group boards use the AddTopic overload that also
													// takes board type Groups and attachedObjectId; all
													// others use the shorter one. Each call filters the
													// body through FilterPostedHtml and passes the raw
													// ekcategoryselection value. The returned id becomes
													// _topicID, which the message below uses as
													// ContentID.
													if (_BoardType == EkEnumeration.CMSForumTypes.Groups)
													{
														_topicID = Connection.AddTopic(csubj, curapp, FilterPostedHtml(Context.Request.Form[GetEditorFieldName()], _Board.AcceptedHTML), _forumID, (EkEnumeration.DiscussionObjPriority)Enum.ToObject(typeof(EkEnumeration.DiscussionObjPriority), Convert.ToInt32(Context.Request.Form["ektopicgrp"])), Context.Request.Form["ekcategoryselection"], GetBoardID, iLanguage, EkEnumeration.CMSForumTypes.Groups, attachedObjectId);
													}
													else
													{
														_topicID = Connection.AddTopic(csubj, curapp, FilterPostedHtml(Context.Request.Form[GetEditorFieldName()], _Board.AcceptedHTML), _forumID, (EkEnumeration.DiscussionObjPriority)Enum.ToObject(typeof(EkEnumeration.DiscussionObjPriority), Convert.ToInt32(Context.Request.Form["ektopicgrp"])), Context.Request.Form["ekcategoryselection"], GetBoardID, iLanguage);
													}
												}
												else
												{
													if (_BoardType == EkEnumeration.CMSForumTypes.Groups)
													{
														_topicID = Connection.AddTopic(csubj, curapp, FilterPostedHtml(Context.Request.Form[GetEditorFieldName()], _Board.AcceptedHTML), _forumID, 0, Context.Request.Form["ekcategoryselection"], GetBoardID, iLanguage, EkEnumeration.CMSForumTypes.Groups, attachedObjectId);
													}
													else
													{
														_topicID = Connection.AddTopic(csubj, curapp, FilterPostedHtml(Context.Request.Form[GetEditorFieldName()], _Board.AcceptedHTML), _forumID, 0, Context.Request.Form["ekcategoryselection"], GetBoardID, iLanguage);
													}
												}
											}
											else
											{
												if (_BoardType == EkEnumeration.CMSForumTypes.Groups)
												{
													_topicID = Connection.AddTopic(csubj, curapp, FilterPostedHtml(Context.Request.Form[GetEditorFieldName()], _Board.AcceptedHTML), _forumID, 0, Context.Request.Form["ekcategoryselection"], GetBoardID, iLanguage, EkEnumeration.CMSForumTypes.Groups, attachedObjectId);
												}
												else
												{
													_topicID = Connection.AddTopic(csubj, curapp, FilterPostedHtml(Context.Request.Form[GetEditorFieldName()], _Board.AcceptedHTML), _forumID, 0, Context.Request.Form["ekcategoryselection"], GetBoardID, iLanguage);
												}
											}
										}
										else
										{
											if (_BoardType == EkEnumeration.CMSForumTypes.Groups)
											{
												_topicID = Connection.AddTopic(csubj, curapp, FilterPostedHtml(Context.Request.Form[GetEditorFieldName()], _Board.AcceptedHTML), _forumID, 0, Context.Request.Form["ekcategoryselection"], GetBoardID, iLanguage, EkEnumeration.CMSForumTypes.Groups, attachedObjectId);
											}
											else
											{
												_topicID = Connection.AddTopic(csubj, curapp, FilterPostedHtml(Context.Request.Form[GetEditorFieldName()], _Board.AcceptedHTML), _forumID, 0, Context.Request.Form["ekcategoryselection"], GetBoardID, iLanguage);
											}
										}
										// Once the topic exists its opening message is built on a
										// fresh message object: same language rule as replies,
										// title "Board : Forum : subject", state from curapp, and
										// ParentID -2 rather than the -1, negated or positive
										// values used for replies.
										emsg = Connection.GetMessageRef();
										if (Connection.api.ContentLanguage > 0)
										{
											emsg.ContentLanguage = Connection.api.ContentLanguage;
											emsg.LanguageID = Connection.api.ContentLanguage;
										}
										else
										{
											emsg.ContentLanguage = Connection.api.DefaultContentLanguage;
											emsg.LanguageID = Connection.api.DefaultContentLanguage;
										}
										emsg.ContentTitle = _Board.Name + " : " + _Board.Forums[0].Name + " : " + csubj;
										emsg.ContentID = _topicID;
										// Added for bug UCCIL00017185
										emsg.AssignedByUserID = Connection.api.UserId.ToString();
										emsg.CreatedByUserID = Connection.api.UserId;
										emsg.DateCreated = DateTime.UtcNow.ToLongDateString() + " " + DateTime.UtcNow.ToLongTimeString();
										emsg.TaskTypeID = Convert.ToInt64(EkEnumeration.TaskType.topicPost.GetHashCode());
										emsg.State = ((!curapp) ? EkEnumeration.TaskState.postPendSet.GetHashCode().ToString() : EkEnumeration.TaskState.postPosted.GetHashCode().ToString());
										emsg.URLpath = _urlpath;
										// to add host url in MSG
										emsg.HostURL = Context.Request.ServerVariables["HTTP_HOST"];
										emsg.Description = FilterPostedHtml(Context.Request.Form[GetEditorFieldName()], _Board.AcceptedHTML);
										emsg.TaskTitle = "TopicReply";
										emsg.ImpersonateUser = true;
										emsg.CommentDisplayName = "";
										emsg.ParentID = -2;
										emsg.CommentEmail = "";
										emsg.CommentURI = Context.Request.ServerVariables["REMOTE_ADDR"].ToString();
										emsg.FileAttachments = ObtainFileAttachmentInfo();
										if (iLanguage == -1)
										{
											iLanguage = Connection.api.DefaultContentLanguage;
										}
										emsg.AddTask(iLanguage);
										
										// With a forum id above 0 the user goes back to that
										// forum's topic list; otherwise to the new topic's posts.
										// As with the other redirects, the response is not ended
										// here.
										if (_forumID > 0)
										{
											this.Context.Response.Redirect(_urlpath + geturlstring(new string[] { _dynamicGroupParam, _dynamicForumParam, _dynamicThreadParam, "m", "u", "objectid", "objecttype", "page", "tellara", "pm", "topicstarter" }, new string[] { "topics", _forumID.ToString() }, _urlparams), false);
										}
										else
										{
											this.Context.Response.Redirect(_urlpath + geturlstring(new string[] { _dynamicGroupParam, _dynamicForumParam, _dynamicThreadParam, "m", "u", "objectid", "objecttype", "page", "tellara", "pm", "topicstarter" }, new string[] { "posts", "", emsg.ContentID.ToString() }, _urlparams), false);
										}
									}
								}
								else
								{
									// code added to take care of folder permission
									break;
								}
								break;
						}
						break;
					}
					
					// Do not display the edit page when a postdelete request is done.
					Page.EnableViewState = false;
					// View state is switched off for the page first. Deletion then runs only on a
					// non-postback postdelete request from an address that is not banned; the
					// content language is switched to the message's own language before
					// permissions load, and stays switched unless the closing block changes it.
					if (_displaymode == "postdelete" && !bbWarn)
					{
						emsg = Connection.GetMessage(_messageID);
						int iContentlanguage = emsg.LanguageID;
						Connection.api.RequestInformationRef.ContentLanguage = iContentlanguage;

						// code added to take care of content permission
						security_data = Connection.contentapi.LoadPermissions(emsg.ContentID, "content", iContentlanguage, ContentAPI.PermissionResultType.Common);
						// Admins, the author, and users with CanAddToImageLib in an unlocked forum
						// may delete. DeleteTasksV2 removes the message, the topic's statistics
						// are recomputed and its views refreshed. Without permission nothing is
						// deleted, yet the redirect below still happens.
						if (Connection.api.IsAdmin() || (((!ForumLocked && security_data.CanAddToImageLib)) || emsg.CreatedByUserID == loggedInUserID))
						{
							Connection.api.RequestInformationRef.ContentLanguage = iContentlanguage;
							_topicID = emsg.ContentID;
							emsg.DeleteTasksV2(_messageID.ToString(), iContentlanguage, 0);
							ForumManager.UpdateStatisticsForTopic(emsg.ContentID); //Realtime statistics
							emsg.UpdateDiscussionTopicViews(false);
						}
						// A _currentpage above 1 is carried into the redirect so the user lands on
						// the same page of the topic; page 1 or less uses the plain topic link.
						if (_currentpage > 1)
						{
							this.Context.Response.Redirect(_urlpath + geturlstring(new string[] { _dynamicGroupParam, _dynamicForumParam, _dynamicThreadParam, "m", "u", "objectid", "objecttype", "page", "tellara", "pm", "topicstarter" }, new string[] { "posts", "", _topicID.ToString(), "", "", "", "", _currentpage.ToString() }, _urlparams), false);
						}
						else
						{
							this.Context.Response.Redirect(_urlpath + geturlstring(new string[] { _dynamicGroupParam, _dynamicForumParam, _dynamicThreadParam, "m", "u", "objectid", "objecttype", "page", "tellara", "pm", "topicstarter" }, new string[] { "posts", "", _topicID.ToString() }, _urlparams), false);
						}
					}
					// Form drawing for the posting modes, reached on a first visit, after
					// accepting terms, for a banned address, or after a postdelete redirect was
					// sent. Each case opens a table and its first row; the shared code after the
					// switch closes that row and writes the body.
					switch (_displaymode)
					{
						case "postdelete":
							// The postdelete view is only a header with the generic error message;
							// the shared code below closes its row and table.
							if (_Board == null)
							{
								_Board = Connection.GetBoard(GetBoardID);
							}
							if (!string.IsNullOrEmpty(_stylesheet))
							{
								_Board.StyleSheet = _stylesheet; // stylesheet defined in web form will override the board's setting
							}
							_DisplayText.Append("<link href=\"" + Connection.api.SitePath + _Board.StyleSheet + "\" rel=\"stylesheet\" type=\"text/css\" />");
							_DisplayText.Append("<table class=\"content ekContent ekContentPostDelete\" cellspacing=\"1\" cellpadding=\"4\">" + Environment.NewLine);
							_DisplayText.Append("	<tr>" + Environment.NewLine);
							_DisplayText.Append("		<td class=\"header1 ekHeader1\" colspan=\"2\"><span>" + this.Connection.api.EkMsgRef.GetMessageForLanguage("generic error information msg", LanguageID) + "</span></td>" + Environment.NewLine);
							break;
						case "postedit":
							// For editing, the message is loaded first and its topic's board
							// fetched through GetTopicForEdit; the message text is preloaded into
							// the editor further down.
							emsg = Connection.GetMessage(_messageID);
							_Board = Connection.GetTopicForEdit(emsg.ContentID, LanguageID);
							if (!string.IsNullOrEmpty(_stylesheet))
							{
								_Board.StyleSheet = _stylesheet; // stylesheet defined in web form will override the board's setting
							}
							_DisplayText.Append("<link href=\"" + Connection.api.SitePath + _Board.StyleSheet + "\" rel=\"stylesheet\" type=\"text/css\" />");

							// code added to take care of content permission
							if (iLanguage == -1)
							{
								iLanguage = _Board.Forums[0].Topics[0].LanguageId;
								security_data = Connection.LoadPerm(_topicID, "content", iLanguage);
							}
							else
							{
								security_data = Connection.LoadPerm(_topicID, "content", iLanguage);
							}
							NavLinks();
							_DisplayText.Append("<table class=\"content ekContent ekContentPostEdit\" cellspacing=\"1\" cellpadding=\"4\">" + Environment.NewLine);
							_DisplayText.Append("	<tr>" + Environment.NewLine);
							// The redirect condition is: forum locked, or a logged-out user on a
							// board that requires authentication, since (UserLoggedIn() !=
							// RequireAuthentication) && !UserLoggedIn() is true only for that
							// pair. Admins are never redirected, and because the redirect does not
							// end the response, the form is still appended.
							if (ForumLocked || ((UserLoggedIn() != _Board.RequireAuthentication) && !UserLoggedIn()))
							{
								if (!Connection.api.IsAdmin())
								{
									Context.Response.Redirect(_urlpath + geturlstring(new string[] { _dynamicGroupParam, _dynamicForumParam, _dynamicThreadParam, "m", "u", "objectid", "objecttype", "page", "tellara", "pm", "topicstarter" }, new string[] { }, _urlparams), false);
								}
							}
							if (emsg != null)
							{
								strMessage = emsg.Description;
							}
							_DisplayText.Append("		<td class=\"header1 ekHeader1\" colspan=\"2\"><span>" + this.Connection.api.EkMsgRef.GetMessageForLanguage("lbl edit post", LanguageID) + "</span></td>" + Environment.NewLine);
							break;
						case "postreply":
							_Board = Connection.GetTopicForEdit(_topicID, LanguageID);
							if (_Board != null)
							{
								if (!string.IsNullOrEmpty(_stylesheet))
								{
									_Board.StyleSheet = _stylesheet; // stylesheet defined in web form will override the board's setting
								}
								_DisplayText.Append("<link href=\"" + Connection.api.SitePath + _Board.StyleSheet + "\" rel=\"stylesheet\" type=\"text/css\" />");
								// Quoting: with _quote set and a message id above 0, the quoted
								// message is wrapped in quote and innerquote divs under its
								// display name and the localized "wrote" label, and becomes the
								// editor's starting text.
								if (_quote && _messageID > 0)
								{
									emsg = Connection.GetMessage(_messageID);
									if (emsg != null)
									{
										strMessage = "<div class='quote'><b>" + emsg.CommentDisplayName + " " + this.Connection.api.EkMsgRef.GetMessageForLanguage("lbl wrote", LanguageID) + "</b><div class='innerquote'>" + emsg.Description + "</div></div><br/>";
									}
								}

								// code added to take care of content permission
								if (iLanguage == -1)
								{
									iLanguage = _Board.Forums[0].Topics[0].LanguageId;
									security_data = Connection.LoadPerm(_topicID, "content", iLanguage);
								}
								else
								{
									security_data = Connection.LoadPerm(_topicID, "content", iLanguage);
								}

								// The reply form appears only when the authentication rule passes
								// and the board id is above 0; otherwise the editor is hidden and
								// the method returns, so Text is not assigned and the language
								// step is skipped.
								if (((_Board.RequireAuthentication && (Connection.api.UserId > 0) && security_data.IsReadOnlyLib) || !_Board.RequireAuthentication))
								{
									if (GetBoardID > 0)
									{
										NavLinks();
										// m2_Replies is loaded here so the existing replies can be
										// listed beneath the form by ReplyRender at the end of
										// this case.
										m2_Replies = Connection.GetRepliesForTopic(_topicID, GetBoardID);
										_DisplayText.Append("<table class=\"content ekContent ekContentPostReply\" cellspacing=\"1\" cellpadding=\"4\">" + Environment.NewLine);
										_DisplayText.Append("	<tr>" + Environment.NewLine);
										if (ForumLocked || ((UserLoggedIn() != _Board.RequireAuthentication) && !UserLoggedIn()))
										{
											if (!Connection.api.IsAdmin())
											{
												Context.Response.Redirect(_urlpath + geturlstring(new string[] { _dynamicGroupParam, _dynamicForumParam, _dynamicThreadParam, "m", "u", "objectid", "objecttype", "page", "tellara", "pm", "topicstarter" }, new string[] { }, _urlparams), false);
												if (ForumLocked || ((UserLoggedIn() != _Board.RequireAuthentication) && !UserLoggedIn()))
												{
													if (!Connection.api.IsAdmin())
													{
														Context.Response.Redirect(_urlpath + geturlstring(new string[] { _dynamicGroupParam, _dynamicForumParam, _dynamicThreadParam, "m", "u", "objectid", "objecttype", "page", "tellara", "pm", "topicstarter" }, new string[] { }, _urlparams), false);
													}
												}
												_DisplayText.Append("		<td class=\"header1 ekHeader1\" colspan=\"2\"><span>" + this.Connection.api.EkMsgRef.GetMessageForLanguage("lbl post reply", LanguageID) + "</span></td>" + Environment.NewLine);
											}
										}
										// This header cell opens the reply form; the break after
										// it leaves the inner switch and goes on to the shared
										// form code.
										_DisplayText.Append("		<td class=\"header1 ekHeader1\" colspan=\"2\"><span>" + this.Connection.api.EkMsgRef.GetMessageForLanguage("lbl post reply", LanguageID) + "</span></td>" + Environment.NewLine);
										break;
									}
								}
								cdEditor.Visible = false;
								return;
							}
							break;
						case "postnewtopic":
							_Board = Connection.GetForum(_forumID);
							if (!string.IsNullOrEmpty(_stylesheet))
							{
								_Board.StyleSheet = _stylesheet; // stylesheet defined in web form will override the board's setting
							}
							_DisplayText.Append("<link href=\"" + Connection.api.SitePath + _Board.StyleSheet + "\" rel=\"stylesheet\" type=\"text/css\" />");
							// New topics check folder permissions: a board that requires
							// authentication needs a signed-in user with CanAdd, other boards let
							// anyone through. A failing check hides the editor and returns without
							// setting Text.
							security_data = Connection.LoadPerm(_forumID, "folder");

							if ((_Board.RequireAuthentication && (Connection.api.UserId > 0) && security_data.CanAdd) || !_Board.RequireAuthentication)
							{
								if (GetBoardID > 0)
								{
									NavLinks();
									_DisplayText.Append("<table class=\"content ekContent ekContentPostNewTopic\" cellspacing=\"1\" cellpadding=\"4\">" + Environment.NewLine);
									_DisplayText.Append("	<tr>" + Environment.NewLine);
									// Unlike edit and reply, any logged-out non-admin is
									// redirected here whatever the board's RequireAuthentication
									// setting.
									if (ForumLocked || !UserLoggedIn())
									{
										if (!Connection.api.IsAdmin())
										{
											Context.Response.Redirect(_urlpath + geturlstring(new string[] { _dynamicGroupParam, _dynamicForumParam, _dynamicThreadParam, "m", "u", "objectid", "objecttype", "page", "tellara", "pm", "topicstarter" }, new string[] { }, _urlparams), false);
										}
									}
									_DisplayText.Append("		<td class=\"header1 ekHeader1\" colspan=\"2\"><span>" + this.Connection.api.EkMsgRef.GetMessageForLanguage("add topic msg", LanguageID) + "</span></td>" + Environment.NewLine);
									break;
								}
							}
							cdEditor.Visible = false;
							return;
					}
					// A board with blank terms counts as accepted, so the terms panel is shown
					// only when terms text exists and acceptance has not been recorded.
					if (_Board != null)
					{
						if (_Board.TermsAndConditions.Trim().Length == 0 && !bacceptterms)
						{
							  bacceptterms = true;
						}
					}
					
					_DisplayText.Append("	</tr>" + Environment.NewLine);
					// Exactly one of three bodies follows: the IP ban message, the terms panel, or
					// the full editor form.
					if (bbWarn == true)
					{
						_DisplayText.Append("	<tr>" + Environment.NewLine);
						_DisplayText.Append("	    <td class=\"postformheader ekPostFormHeader\">Error:</td>" + Environment.NewLine);
						_DisplayText.Append("	    <td class=\"post ekPost\">" + this.Connection.api.EkMsgRef.GetMessageForLanguage("msg ip ban", LanguageID) + "</td>" + Environment.NewLine);
					}
					else if (bacceptterms == false)
					{
						// The terms panel shows the board's terms as HTML and an acceptterms
						// checkbox; Continue submits only when it is ticked, and that posted field
						// is what the acceptance check near the top of this case records.
						if (_Board != null)
						{
							_DisplayText.Append("	<tr>" + Environment.NewLine);
							_DisplayText.Append("	    <td class=\"postformheader ekPostFormHeader\" >&nbsp;</td>" + Environment.NewLine);
							_DisplayText.Append("	    <td class=\"post ekPost\">" + this.Connection.api.EkMsgRef.GetMessageForLanguage("msg tc header", LanguageID) + "</td>" + Environment.NewLine);
							_DisplayText.Append("	</tr>" + Environment.NewLine);
							_DisplayText.Append("	<tr>" + Environment.NewLine);
							_DisplayText.Append("	    <td class=\"postformheader ekPostFormHeader ekPostFormHeaderNewTopic\" >&nbsp;</td>" + Environment.NewLine);
							_DisplayText.Append("	    <td class=\"post ekPost\">" + _Board.TermsAndConditions + "</td>" + Environment.NewLine);
							_DisplayText.Append("	</tr>" + Environment.NewLine);
							_DisplayText.Append("	<tr>" + Environment.NewLine);
							_DisplayText.Append("	    <td class=\"postformheader ekPostFormHeader\">&nbsp;</td>" + Environment.NewLine);
							_DisplayText.Append("	    <td class=\"post ekPost\"><input type=\"checkbox\" name=\"acceptterms\" id=\"acceptterms\" /> &nbsp;<span class=\"termsimportant\">" + this.Connection.api.EkMsgRef.GetMessageForLanguage("msg tc agree", LanguageID) + "</span><br /><input type=\"submit\" value=\"Continue\" onclick=\"javascript:if (document.getElementById('acceptterms').checked == true) { return true; } else { alert('" + this.Connection.api.EkMsgRef.GetMessageForLanguage("js alert tc rules", LanguageID) + "'); return false; }\" /></td>" + Environment.NewLine);
						}
					}
					else
					{
						// The subject field is ekpostsubject, which the save path reads. Priority
						// radios are offered only to users who may set one; their values 2, 1 and
						// 0 are the numbers the save path turns into DiscussionObjPriority, with 0
						// checked by default.
						if (_displaymode == "postnewtopic")
						{
							_DisplayText.Append("	<tr>" + Environment.NewLine);
							_DisplayText.Append("	    <td class=\"postformheader ekPostFormHeader\">" + this.Connection.api.EkMsgRef.GetMessageForLanguage("generic subject label", LanguageID) + "</td>" + Environment.NewLine);
							_DisplayText.Append("	    <td class=\"post ekPost\"><input name=\"ekpostsubject\" type=\"text\" id=\"ekpostsubject\" class=\"edit\" size=\"55\" /></td>" + Environment.NewLine);
							_DisplayText.Append("   </tr>" + Environment.NewLine);

							// code added to take care of folder permission
							if (Connection.api.IsAdmin() || (!_Board.Forums[0].LockForum && security_data.CanAddToImageLib))
							{
								_DisplayText.Append("	<tr>" + Environment.NewLine);
								_DisplayText.Append("	    <td class=\"postformheader ekPostFormHeader\">" + this.Connection.api.EkMsgRef.GetMessageForLanguage("lbl priority", LanguageID) + ":</td>" + Environment.NewLine);
								_DisplayText.Append("	    <td class=\"post ekPost\">" + Environment.NewLine);
								_DisplayText.Append("	    	<input name=\"ektopicgrp\" type=\"radio\" id=\"ektopicannouncement\" value=\"2\" class=\"edit\" />&nbsp;" + this.Connection.api.EkMsgRef.GetMessageForLanguage("lbl announce", LanguageID) + Environment.NewLine);
								_DisplayText.Append("	    	<input name=\"ektopicgrp\" type=\"radio\" id=\"ektopicsticky\" value=\"1\" class=\"edit\" />&nbsp;" + this.Connection.api.EkMsgRef.GetMessageForLanguage("lbl sticky", LanguageID) + "&nbsp;" + Environment.NewLine);
								_DisplayText.Append("		<input name=\"ektopicgrp\" type=\"radio\" id=\"ektopicnormal\" value=\"0\" class=\"edit\" checked=\"checked\" />&nbsp;" + this.Connection.api.EkMsgRef.GetMessageForLanguage("lbl normal", LanguageID) + "&nbsp;" + Environment.NewLine);
								_DisplayText.Append("	    </td>" + Environment.NewLine);
								_DisplayText.Append("   </tr>" + Environment.NewLine);
							}
						}
						else if (_displaymode == "postreply")
						{
							// When anonymous posting is allowed, a signed-out user with UserID 0
							// gets a hidden ekanon field and a disabled, checked box, so the reply
							// is always saved as Anonymous; a signed-in user gets a real ekanon
							// checkbox, which the browser posts only when ticked.
							if (_AllowAnonymousPost)
							{
								_DisplayText.Append("	<tr>" + Environment.NewLine);
								_DisplayText.Append("	    <td class=\"postformheader ekPostFormHeader\">" + this.Connection.api.EkMsgRef.GetMessageForLanguage("lbl post anon", LanguageID) + ":</td>" + Environment.NewLine);
								if (Connection.UserID() == 0)
								{
									_DisplayText.Append("	    <td class=\"post ekPost\"><input name=\"ekanon\" type=\"hidden\" id=\"ekanon\" value=\"on\" /><input name=\"ekanonfalse\" type=\"checkbox\" id=\"ekanonfalse\" class=\"edit\" disabled checked /></td>" + Environment.NewLine);
								}
								else
								{
									_DisplayText.Append("	    <td class=\"post ekPost\"><input name=\"ekanon\" type=\"checkbox\" id=\"ekanon\" class=\"edit\" /></td>" + Environment.NewLine);
								}
								_DisplayText.Append("   </tr>" + Environment.NewLine);
							}
						}

						_DisplayText.Append("	<tr>" + Environment.NewLine);
						_DisplayText.Append("		<td class=\"postformheader ekPostFormHeader ekPostFormHeaderNewTopic\" >" + this.Connection.api.EkMsgRef.GetMessageForLanguage("lbl desc", LanguageID) + ":<br/>&nbsp;</td>" + Environment.NewLine);
						_DisplayText.Append("		<td class=\"post ekPost\">" + Environment.NewLine);
						// taxonomy code goes here
						// to display category panel for the given forum
						bool ecmTaxonomy = Connection.contentapi.EkContentRef.TaxonomyExistsOnFolder(_Board.Id);
						// topicStarter is true for new topics. Otherwise it needs the
						// _topicstarter flag and either admin rights or the first topic's UserId
						// equal to emsg.AssignedByUserID; with no topics loaded, only admins with
						// the flag qualify. Only the postedit checks below read it.
						bool topicStarter = false;
						if (_displaymode == "postnewtopic")
						{
							topicStarter = true;
						}
						else
						{
							if (_Board.Forums[0].Topics != null && _Board.Forums[0].Topics.Length > 0)
							{
								topicStarter = (_Board.Forums[0].Topics[0].UserId == Convert.ToInt64(emsg.AssignedByUserID) || Connection.api.IsAdmin()) && _topicstarter;
							}
							else
							{
								topicStarter = Connection.api.IsAdmin() && _topicstarter;
							}
						}

						// The Content and Category tabs are drawn for new topics, and for edits by
						// the topic starter; the hidden ekcategoryselection field inside them is
						// what the save paths read and what the CategoryRequired check tests.
						if (ecmTaxonomy == true && (_displaymode == "postnewtopic" || (topicStarter == true && _displaymode == "postedit")))
						{
							_DisplayText.Append("<table height=\"20\" border=\"0\" cellpadding=\"0\" cellspacing=\"0\" width=\"100%\">");
							_DisplayText.Append("<tr>");
							// top menu for content pane
							_DisplayText.Append("<td class=\"ek_tab_activated\" id=\"ek_dvContent\" width=\"1%\" nowrap onClick=\"ek_ShowPane('content');return false;\">");
							_DisplayText.Append("<b>&nbsp;" + this.Connection.api.EkMsgRef.GetMessageForLanguage("top content", LanguageID) + "&nbsp;</b>");
							_DisplayText.Append("</td>");
							_DisplayText.Append("  <td class=\"ek_tab_spacer\" width=\"1%\" nowrap>&nbsp;</td>");
							// top menu for category panel
							_DisplayText.Append("  <td class=\"ek_tab_disabled\" id=\"ek_dvCategory\" width=\"1%\" nowrap onClick=\"ek_ShowPane('category');return false;\">");
							_DisplayText.Append("      <input name=\"ekcategoryselection\" type=\"hidden\" id=\"ekcategoryselection\" value=\"\" /><b>&nbsp;" + this.Connection.api.EkMsgRef.GetMessageForLanguage("lbl discussionforumcategory", LanguageID) + "&nbsp;</b>");
							_DisplayText.Append("  </td>");
							_DisplayText.Append("  <td class=\"ek_tab_last\" width=\"91%\" nowrap>&nbsp;</td>");
							_DisplayText.Append("</tr>");
							_DisplayText.Append("</table>");
						}
						if (ecmTaxonomy == true)
						{
							// The hidden category iframe loads membership_add_content.aspx in add
							// mode with the board id for a new topic, or in edit mode with the
							// topic id, passing the request's content language as both LangType
							// and lang_id.
							if (_displaymode == "postnewtopic")
							{
								// to provide user selected categories list
								// set the call so the return HTML goes to the div
								_DisplayText.Append("<iframe id=\"ek_category\" style=\"display:none;\" src=\"" + Connection.contentapi.RequestInformationRef.ApplicationPath + "/membership_add_content.aspx?forum=1&mode_id=" + GetBoardID + "&mode=add&LangType=" + Connection.contentapi.RequestInformationRef.ContentLanguage + "&lang_id=" + Connection.contentapi.RequestInformationRef.ContentLanguage + "&editorVisible=false\"></iframe>");
							}
							else if (topicStarter == true && _displaymode == "postedit")
							{
								// to provide user selected categories list
								// set the call so the return HTML goes to the div
								_DisplayText.Append("<iframe id=\"ek_category\" style=\"display:none;\" src=\"" + Connection.contentapi.RequestInformationRef.ApplicationPath + "/membership_add_content.aspx?forum=1&mode_id=" + _Board.Forums[0].Topics[0].Id + "&mode=edit&LangType=" + Connection.contentapi.RequestInformationRef.ContentLanguage + "&lang_id=" + Connection.contentapi.RequestInformationRef.ContentLanguage + "&editorVisible=false\"></iframe>");
							}
						}

						// The editor type picks one of two editors: contentdesigner fills cdEditor
						// with strMessage, while aloha and any other value fill aEditor.
						string editorType = GetEditorType();
						_DisplayText.Append("<span id=\"ek_forum_editor\">");
						_DisplayText.Append("<!-- editor goes here -->" + Environment.NewLine);
						_DisplayText.Append("			<table border='0' cellpadding='0' cellspacing='2' width='100%' height='5'>" + Environment.NewLine);
						_DisplayText.Append("			<tr>" + Environment.NewLine);
						switch (editorType)
						{
							case "contentdesigner":
								if (cdEditor != null)
								{
									cdEditor.Content = strMessage;
									cdEditor.ShowHtmlMode = _jsehtml;
									cdEditor.Visible = true;
								}
								break;
							case "aloha":
							default:
								if (aEditor != null)
								{
									aEditor.Content = strMessage;
									aEditor.Visible = true;

									_DisplayText.AppendLine("<script type=\"text/javascript\" >");
									// The aloha script builds client ids from GetEditorFieldName:
									// every '$' becomes '_', then '_textValue' becomes
									// '_EIC_Body_Content'. For "ctl00$main$forum_textValue" the
									// value goes to "ctl00_main_forum_textValue" and the HTML to
									// "ctl00_main_forum_EIC_Body_Content". The value is written
									// with EscapeAndEncode, the HTML with Escape.
									_DisplayText.AppendLine("Jallavik.ready(function() {var id = '" + GetEditorFieldName() + "';");
									_DisplayText.AppendLine("id = id.replace(/\\$/g, '_');$jallavik('#' + id).val('" + Jallavik.Cms.API.JS.EscapeAndEncode(strMessage) + "');");
									_DisplayText.AppendLine("id = id.replace('_textValue', '_EIC_Body_Content');$jallavik('#' + id).html('" + Jallavik.Cms.API.JS.Escape(strMessage) + "');});");
									_DisplayText.AppendLine("</script>");
								}
								break;
						}
						_DisplayText.Append("			  </td>" + Environment.NewLine);
						_DisplayText.Append("			</tr>" + Environment.NewLine);
						_DisplayText.Append("			</table>" + Environment.NewLine);
						_DisplayText.AppendLine("</span>");
						_DisplayText.Append("		</td>" + Environment.NewLine);
						_DisplayText.Append("	</tr>" + Environment.NewLine);
						
						// code added to take care of file permission
						if (security_data.IsAdmin || security_data.CanAddToFileLib)
						{
                            _DisplayText.Append("	<tr>" + Environment.NewLine);
							_DisplayText.Append("	    <td class=\"postformheader ekPostFormHeader ekPostFormHeaderNewTopic\">" + this.Connection.api.EkMsgRef.GetMessageForLanguage("lbl attached files", LanguageID) + ":</td>" + Environment.NewLine);
							_DisplayText.Append("	    <td class=\"post ekPost\">");
							_DisplayText.Append("<div id=\"ek_Editor\">");
							_DisplayText.Append("			" + this.Connection.api.EkMsgRef.GetMessageForLanguage("lbl valid ext", LanguageID) + ": " + EkFunctions.RemoveHTML(_Board.AcceptedExtensions.ToLower()) + "<br /><br />" + Environment.NewLine);
							_DisplayText.Append("	        <div id=\"ek_attachfiles\">" + Environment.NewLine);

							if (_displaymode == "postedit")
							{
								// For edits, each existing attachment gets a div and a hidden
								// ek_attachedfile_id_<ID> input. The file path is JS-escaped and
								// then HTML-encoded because it sits in single-quoted script inside
								// an attribute; doselect acts only on 'toggle', a click, which
								// opens the file.
								for (int iLoop = 0; iLoop < emsg.FileAttachments.Length; iLoop++)
								{
									string attachPath = EkFunctions.HtmlEncode(Jallavik.Cms.API.JS.Escape(emsg.FileAttachments[iLoop].Filepath));
									_DisplayText.Append("   	    <div id=\"ekfile_" + emsg.FileAttachments[iLoop].ID + "\" onMouseOver=\"doselect(this,'over','" + attachPath + "');\" onMouseOut=\"doselect(this,'out','" + attachPath + "');\" onClick=\"doselect(this,'toggle','" + attachPath + "');\">" + Environment.NewLine);
									_DisplayText.Append("			        <img alt=\"Attachment\" src=\"" + Connection.api.AppImgPath + "doc.gif\" border=\"0\">&nbsp;" + EkFunctions.HtmlEncode(emsg.FileAttachments[iLoop].Filename) + " (" + emsg.FileAttachments[iLoop].FileSize + " bytes) <input type=\"hidden\" name=\"ek_attachedfile_id_" + emsg.FileAttachments[iLoop].ID + "\" id=\"ek_attachedfile_id_" + emsg.FileAttachments[iLoop].ID + "\" value=\"" + emsg.FileAttachments[iLoop].ID + "\" />" + Environment.NewLine);
									_DisplayText.Append("               </div>" + Environment.NewLine);
								}
							}
							_DisplayText.Append("	        </div>" + Environment.NewLine);
							_DisplayText.Append("   <script language=\"javascript\" type=\"text/javascript\">" + Environment.NewLine);
							_DisplayText.Append("   function attachfiles(url, width, height)" + Environment.NewLine);
							_DisplayText.Append("   {" + Environment.NewLine);
							_DisplayText.Append("	    window.open(url, \"" + this.Connection.api.EkMsgRef.GetMessageForLanguage("lbl attachments", LanguageID) + "\", \"statusbar=no,menubar=no,toolbar=no,scrollbars=yes,resizable=yes,width=\" + width + \",height=\" + height);" + Environment.NewLine);
							_DisplayText.Append("	    return false;" + Environment.NewLine);
							_DisplayText.Append("   }" + Environment.NewLine);
							_DisplayText.Append("   function doselect(eAttach, smode, urllocation)" + Environment.NewLine);
							_DisplayText.Append("   {" + Environment.NewLine);
							_DisplayText.Append("	     if (smode == 'toggle') { window.open(urllocation,'Attachment'); }" + Environment.NewLine);
							_DisplayText.Append("   }" + Environment.NewLine);
							_DisplayText.Append("   </script>" + Environment.NewLine);
							// The attachments popup gets the message id when editing and -1
							// otherwise, together with forum, board and topic ids, and opens at
							// 480 by 480.
							if (_displaymode == "postedit")
							{
								_DisplayText.Append("           <br /><input class=\"pbutton\" title=\"" + this.Connection.api.EkMsgRef.GetMessageForLanguage("alt attachments", LanguageID) + "\" onclick=\"attachfiles('" + Connection.api.ApplicationPath + "threadeddisc/attachments.aspx?fid=" + _forumID + "&b=" + _Board.Id + "&t=" + _topicID + "&id=" + _messageID + "', 480, 480);\" type=\"button\" value=\"" + this.Connection.api.EkMsgRef.GetMessageForLanguage("lbl attachments", LanguageID) + "\">" + Environment.NewLine);
							}
							else
							{

								_DisplayText.Append("           <br /><input class=\"pbutton\" title=\"" + this.Connection.api.EkMsgRef.GetMessageForLanguage("alt attachments", LanguageID) + "\" onclick=\"attachfiles('" + Connection.api.ApplicationPath + "threadeddisc/attachments.aspx?fid=" + _forumID + "&b=" + _Board.Id + "&t=" + _topicID + "&id=-1', 480, 480);\" type=\"button\" value=\"" + this.Connection.api.EkMsgRef.GetMessageForLanguage("lbl attachments", LanguageID) + "\" />" + Environment.NewLine);
							}
							_DisplayText.AppendLine("</div>");
							_DisplayText.Append("       </td>" + Environment.NewLine);
							_DisplayText.Append("	</tr>" + Environment.NewLine);
						}
						_DisplayText.Append("	<tr>" + Environment.NewLine);
						_DisplayText.Append("		<td align=\"center\" colspan=\"2\" class=\"footer1\" style=\" border-collapse: collapse;\">" + Environment.NewLine);
						// checkPostTitle rejects titles containing *, <, >, | or a double quote
						// and lists what it found in that check order, so "A|B*" alerts with
						// "*,|".
						string checkPost = @"
                                    function checkPostTitle(strTitle) {
                                        var s = new Array();
                                        if(strTitle.indexOf('*')>=0)
                                            s.push('*');
                                            if(strTitle.indexOf('<')>=0)
                                            s.push('<');
                                            if(strTitle.indexOf('>')>=0)
                                            s.push('>');
                                            if(strTitle.indexOf('|')>=0)
                                            s.push('|');
                                            if (strTitle.indexOf(String.fromCharCode(34))>=0)
                                                s.push(String.fromCharCode(34));// ASC of double quote
                                            if (s.length > 0) {
                                                alert('" + Connection.api.EkMsgRef.GetMessageForLanguage("lbl invalid chars in title", LanguageID) + @":' + s.join(','));
                                                return false;
                                            } else {
                                                return true;
                                            }
                                        }";
						_DisplayText.Append("<input type=\"submit\" name=\"ekpostpostreply\" value=\" " + Connection.api.EkMsgRef.GetMessageForLanguage("lbl btn post", LanguageID) + " \" class=\"pbutton\" onclick=\"return topic_onsubmit(this);\" />" + Environment.NewLine);
						// Include javascript functions needed for button event checks
						_DisplayText.Append("<script type=\"text/javascript\" language=\"JavaScript1.2\">" + Environment.NewLine);
						// ek_isdisabled blocks a second submit: it becomes true once the content
						// passes, and any later click takes the final else and returns false.
						_DisplayText.Append("var ek_isdisabled = false;" + Environment.NewLine);
						_DisplayText.Append("var ek_tdPath = '" + Connection.api.RequestInformationRef.ApplicationPath + "/threadeddisc';" ).Append( Environment.NewLine);
						_DisplayText.Append(checkPost + Environment.NewLine);
						_DisplayText.Append("function topic_onsubmit(eButton){ " + Environment.NewLine);
						//taxonomy - Transfer category selection to form element
						if (ecmTaxonomy == true)
						{
							// Before anything is checked, the category iframe's SaveCategory runs
							// when that function exists, which is how the chosen categories reach
							// the form.
							_DisplayText.Append("if( document.getElementById('ek_category') ) {" + Environment.NewLine);
							_DisplayText.Append("    if(typeof(document.getElementById('ek_category').contentWindow.SaveCategory) != 'undefined'){document.getElementById('ek_category').contentWindow.SaveCategory();" + Environment.NewLine);
							_DisplayText.Append("}}" + Environment.NewLine);
						}
						//taxonomy - Check to see if a category was selected
						if (CategoryRequired) //Property option is selected
						{
							// With CategoryRequired, an empty ekcategoryselection stops submission
							// and opens the category pane; when the field is absent, as without
							// taxonomy tabs, the check lets the post through.
							_DisplayText.Append("   var category = document.getElementById('ekcategoryselection');" + Environment.NewLine);
							_DisplayText.Append("   if( category != null && category.value == '' ) {" + Environment.NewLine);
							_DisplayText.Append("       alert('" + Connection.api.EkMsgRef.GetMessageForLanguage("js tax cat req", LanguageID) + "');ek_ShowPane('category');return false;" + Environment.NewLine);
							_DisplayText.Append("   }" + Environment.NewLine);

						}
						_DisplayText.Append("   if (ek_isdisabled == false) {" + Environment.NewLine);
						_DisplayText.Append("   eButton.value = ' " + Connection.api.EkMsgRef.GetMessageForLanguage("btn please wait", LanguageID) + " ';" + Environment.NewLine);
						// The body is read from whichever editor was rendered: the content
						// designer through GetRadEditor with GetCleanUniqueID() plus
						// "_content_html", the aloha editor through the editable whose id is its
						// ClientID plus "_EIC_Body_Content".
						switch (editorType)
						{
							case "contentdesigner":
								_DisplayText.Append("var editor = GetRadEditor('" + GetCleanUniqueID() + "_content_html');var ftopictext = editor.getContent(\"document\");");
								break;
							case "aloha":
							default:
								string aEditorName = aEditor.ClientID + "_EIC_Body_Content";
								_DisplayText.Append("var e = Aloha.getEditableById('" + aEditorName + "');var ftopictext = e.getContents();");
								break;
						}
						
						// just do processing for post new topic
						if (_displaymode == "postnewtopic")
						{
							// New topics need a title free of the rejected characters and
							// non-empty after trimming, plus non-empty body text; each failure
							// restores the button caption and returns false. Replies and edits
							// check only the body.
							_DisplayText.Append("   var ftopictitle = document.getElementById(\"ekpostsubject\").value; " + Environment.NewLine);
							_DisplayText.Append("   if (!checkPostTitle(ftopictitle)) { eButton.value = ' " + Connection.api.EkMsgRef.GetMessageForLanguage("lbl btn post", LanguageID) + " '; return false;  }" + Environment.NewLine);
							_DisplayText.Append("   if (Trim(ftopictitle).length > 0) {" + Environment.NewLine);
							_DisplayText.Append("       if (Trim(ftopictext).length > 0) {; " + Environment.NewLine);
							_DisplayText.Append("           ek_isdisabled = true; " + Environment.NewLine);
							_DisplayText.Append("           return true; " + Environment.NewLine);
							_DisplayText.Append("       } else {" + Environment.NewLine);
							_DisplayText.Append("           alert('" + Connection.api.EkMsgRef.GetMessageForLanguage("js: null text message", LanguageID) + "'); " + Environment.NewLine);
							_DisplayText.Append("   eButton.value = ' " + Connection.api.EkMsgRef.GetMessageForLanguage("lbl btn post", LanguageID) + " ';" + Environment.NewLine);
							_DisplayText.Append("           return false; " + Environment.NewLine);
							_DisplayText.Append("       }" + Environment.NewLine);
							//taxonomy code goes here
							//to check whether ecmTaxonomy exists
							//to trigger SaveCategory() on the selected taxonomy panel
							_DisplayText.Append("   var category_frame = document.getElementById('ek_category');" + Environment.NewLine);
							_DisplayText.Append("   if( category_frame ) { " + Environment.NewLine);
							_DisplayText.Append("      document.getElementById('ek_category').contentWindow.SaveCategory();" + Environment.NewLine);
							_DisplayText.Append("   }" + Environment.NewLine);
							_DisplayText.Append("   } else { " + Environment.NewLine);
							_DisplayText.Append("       alert('" + Connection.api.EkMsgRef.GetMessageForLanguage("js: subject required", LanguageID) + "'); " + Environment.NewLine);
							_DisplayText.Append("   eButton.value = ' " + Connection.api.EkMsgRef.GetMessageForLanguage("lbl btn post", LanguageID) + " ';" + Environment.NewLine);
							_DisplayText.Append("       return false; " + Environment.NewLine);
							_DisplayText.Append("   } " + Environment.NewLine);
						}
						else
						{
							_DisplayText.Append("       if (Trim(ftopictext).length > 0) {; " + Environment.NewLine);
							_DisplayText.Append("       ek_isdisabled = true; " + Environment.NewLine);
							_DisplayText.Append("       return true; " + Environment.NewLine);
							_DisplayText.Append("       } else {" + Environment.NewLine);
							_DisplayText.Append("           alert('" + Connection.api.EkMsgRef.GetMessageForLanguage("js: null text message", LanguageID) + "'); " + Environment.NewLine);
							_DisplayText.Append("   eButton.value = ' " + Connection.api.EkMsgRef.GetMessageForLanguage("lbl btn post", LanguageID) + " ';" + Environment.NewLine);
							_DisplayText.Append("           return false; " + Environment.NewLine);
							_DisplayText.Append("       }" + Environment.NewLine);
						}
						_DisplayText.Append("   } else { " + Environment.NewLine);
						_DisplayText.Append("       return false; " + Environment.NewLine);
						_DisplayText.Append("   } " + Environment.NewLine);
						_DisplayText.Append("}" + Environment.NewLine);
						// Trim strips only space characters, not tabs or line breaks: "  hi "
						// becomes "hi", but a body holding just a line break still counts as
						// non-empty.
						_DisplayText.Append("function Trim (string) { " + Environment.NewLine);
						_DisplayText.Append("if (string.length > 0) { " + Environment.NewLine);
						_DisplayText.Append("string = RemoveLeadingSpaces (string); " + Environment.NewLine);
						_DisplayText.Append("} " + Environment.NewLine);
						_DisplayText.Append("if (string.length > 0) { " + Environment.NewLine);
						_DisplayText.Append("string = RemoveTrailingSpaces(string); " + Environment.NewLine);
						_DisplayText.Append("} " + Environment.NewLine);
						_DisplayText.Append("return string; " + Environment.NewLine);
						_DisplayText.Append("} " + Environment.NewLine);
						// remove Leading white spaces
						_DisplayText.Append("function RemoveLeadingSpaces(string) {while(string.substring(0, 1) == \" \") { " + Environment.NewLine);
						_DisplayText.Append("string = string.substring(1, string.length); " + Environment.NewLine);
						_DisplayText.Append("} " + Environment.NewLine);
						_DisplayText.Append("return string; " + Environment.NewLine);
						_DisplayText.Append("} " + Environment.NewLine);
						// remove trailing white space
						_DisplayText.Append("function RemoveTrailingSpaces(string) { " + Environment.NewLine);
						_DisplayText.Append("while(string.substring((string.length - 1), string.length) == \" \") { " + Environment.NewLine);
						_DisplayText.Append("string = string.substring(0, (string.length - 1)); " + Environment.NewLine);
						_DisplayText.Append("} " + Environment.NewLine);
						_DisplayText.Append("return string; " + Environment.NewLine);
						_DisplayText.Append("} " + Environment.NewLine);
						_DisplayText.Append("</script>" + Environment.NewLine);
						// Cancel steps back one entry in browser history without posting anything.
						_DisplayText.Append("			<input type=\"button\" name=\"ekpostcancel\" value=\"" + Connection.api.EkMsgRef.GetMessageForLanguage("generic cancel", LanguageID) + "\" class=\"pbutton\" onclick=\"javascript:history.go(-1);\" />" + Environment.NewLine);
					}

					_DisplayText.Append("		</td>" + Environment.NewLine);
					_DisplayText.Append("	</tr>" + Environment.NewLine);
					_DisplayText.Append("</table>" + Environment.NewLine);
					// After the table closes, the replies loaded earlier are rendered beneath the
					// reply form, except for banned addresses.
					if ((_displaymode == "postreply") && (!bbWarn))
					{
						ReplyRender(m2_Replies, "postreply");
					}
					break;
				case "profile":
					// EASY Hack #5
					CustomAttributeData.Add(iAttNdx++, "userid", _userID);
					// The profile view gets the user id, whether to show posts, the exclude list
					// and the HideUserProfile setting as attributes.
					CustomAttributeData.Add(iAttNdx++, "showposts", _showposts);
					CustomAttributeData.Add(iAttNdx++, "excludelist", _excludelist);
					// Added HideUserProfile from property setting.
					CustomAttributeData.Add(iAttNdx++, "HideUserProfile", HideUserProfile);
					_DisplayText.Append(Connection.GetBoardString(GetBoardID, ClientID, _displaymode, _urlpath, Context.Request.QueryString, ref CustomAttributeData, EnableThreadRating, Page));
					if (CustomAttributeData["stylesheet"].DoesAtrributeExist)
					{
						if (Stylesheet != string.Empty && File.Exists(HttpContext.Current.Server.MapPath(Connection.api.SitePath + Stylesheet)))
						{
							_DisplayText.Append("<link href=\"" + Connection.api.SitePath + Stylesheet + "\" rel=\"stylesheet\" type=\"text/css\" />");
						}
						else
						{
							_DisplayText.Append("<link href=\"" + Connection.api.SitePath + Convert.ToString(CustomAttributeData["stylesheet"].Value) + "\" rel=\"stylesheet\" type=\"text/css\" />");
						}
					}
					break;
				case "moderate":
					_DisplayText.Append(Connection.GetBoardString(GetBoardID, ClientID, _displaymode, _urlpath, Context.Request.QueryString, ref CustomAttributeData, EnableThreadRating, Page));
					if (CustomAttributeData["stylesheet"].DoesAtrributeExist)
					{
						if (Stylesheet != string.Empty && File.Exists(HttpContext.Current.Server.MapPath(Connection.api.SitePath + Stylesheet)))
						{
							_DisplayText.Append("<link href=\"" + Connection.api.SitePath + Stylesheet + "\" rel=\"stylesheet\" type=\"text/css\" />");
						}
						else
						{
							_DisplayText.Append("<link href=\"" + Connection.api.SitePath + Convert.ToString(CustomAttributeData["stylesheet"].Value) + "\" rel=\"stylesheet\" type=\"text/css\" />");
						}
					}
					break;
				case "pmessage":
					string strPrivateForm = "";
					// bPost is kept on the field as well as in the postback entry.
					bPost = CheckForPostback();
					CustomAttributeData.Add(iAttNdx++, "userid", _userID);
					CustomAttributeData.Add(iAttNdx++, "postback", bPost);
					CustomAttributeData.Add(iAttNdx++, "messageid", _messageID);
					string editorPmessage = GetEditorType();
					// Check to see if the page had a postback
					if (bPost)
					{
						// On postback the subject is HTML-encoded; the body comes from the aloha
						// field HTML-decoded, or otherwise from cdEditor.Content. The aloha editor
						// is hidden once the message is sent.
						CustomAttributeData.Add(iAttNdx++, "subject", EkFunctions.HtmlEncode(Context.Request.Form["ekpmsgsubject"]));
						CustomAttributeData.Add(iAttNdx++, "message");
						if ("aloha" == editorPmessage)
						{
								CustomAttributeData["message"].Value = EkFunctions.HtmlDecode(Context.Request.Form[GetEditorFieldName()]); //should be from aloha
						}
						else
						{
							CustomAttributeData["message"].Value = cdEditor.Content;
						}
						strPrivateForm = Connection.GetBoardString(GetBoardID, ClientID, _displaymode, _urlpath, Context.Request.QueryString, ref CustomAttributeData, EnableThreadRating, Page);
						// hide toolbar
						if (aEditor != null)
						{
							aEditor.Visible = false;
						}
					}
					else
					{
						// get the page from the new page
						strPrivateForm = Connection.GetBoardString(GetBoardID, ClientID, _displaymode, _urlpath, Context.Request.QueryString, ref CustomAttributeData, EnableThreadRating, Page);
						// On a first visit with the content designer, an opening table and row are
						// written before the form markup and the editor is shown with HTML mode
						// off.
						if ("contentdesigner" == editorPmessage)
						{
							_DisplayText.Append("			<table border='0' cellpadding='0' cellspacing='2' width='100%' height='5'>" + Environment.NewLine);
							_DisplayText.Append("			<tr>" + Environment.NewLine);
							// create the content editor on the screen
							cdEditor.ShowHtmlMode = false;
							cdEditor.Visible = true;
						}
					}
					// render the page
					_DisplayText.Append(strPrivateForm);
					if (CustomAttributeData["stylesheet"].DoesAtrributeExist)
					{
						if (Stylesheet != string.Empty && File.Exists(HttpContext.Current.Server.MapPath(Connection.api.SitePath + Stylesheet)))
						{
							_DisplayText.Append("<link href=\"" + Connection.api.SitePath + Stylesheet + "\" rel=\"stylesheet\" type=\"text/css\" />");
						}
						else
						{
							_DisplayText.Append("<link href=\"" + Connection.api.SitePath + Convert.ToString(CustomAttributeData["stylesheet"].Value) + "\" rel=\"stylesheet\" type=\"text/css\" />");
						}
					}
					break;
				case "messages":
					CustomAttributeData.Add(iAttNdx++, "folderid", _folderID);
					CustomAttributeData.Add(iAttNdx++, "messageid", _messageID);
					// Deletion starts on a delmessages field, on both coordinates of an image
					// button named delmessages (browsers post name.x and name.y), or on
					// delMessageFlag set to "true".
					if (Context.Request.Form["delmessages"] != null || ((Context.Request.Form["delmessages.x"] != null && Context.Request.Form["delmessages.y"] != null)) || (Context.Request.Form["delMessageFlag"] != null && Context.Request.Form["delMessageFlag"].ToString() == "true"))
					{
						string delMessageList = "";
						CustomAttributeData.Add(iAttNdx++, "delmessages", true);
						int iKeys = 0;
						//loops the form collection
						while (iKeys < Context.Request.Form.Count)
						{
							// Keys starting with forum_message_delcheck_, in any case, add what
							// follows the prefix: "forum_message_delcheck_17" and
							// "Forum_Message_DelCheck_23" give "17,23". An empty list is still
							// added when none match.
							int iIndex = Context.Request.Form.Keys[iKeys].ToLower().IndexOf("forum_message_delcheck_");
							string formValue = Context.Request.Form.Keys[iKeys].ToLower();
							if (iIndex == 0)
							{
								formValue = formValue.Substring("forum_message_delcheck_".Length);
								if (delMessageList.Length > 0)
								{
									delMessageList += "," + formValue; // Append it to the string
								}
								else
								{
									delMessageList = formValue; // just set it to the string
								}
							}
							iKeys += 1;
						}
						CustomAttributeData.Add(iAttNdx++, "delmessagelist", delMessageList);
					}
					_DisplayText.Append(Connection.GetBoardString(GetBoardID, ClientID, _displaymode, _urlpath, Context.Request.QueryString, ref CustomAttributeData, EnableThreadRating, Page));
					if (CustomAttributeData["stylesheet"].DoesAtrributeExist)
					{
						if (Stylesheet != string.Empty && File.Exists(HttpContext.Current.Server.MapPath(Connection.api.SitePath + Stylesheet)))
						{
							_DisplayText.Append("<link href=\"" + Connection.api.SitePath + Stylesheet + "\" rel=\"stylesheet\" type=\"text/css\" />");
						}
						else
						{
							_DisplayText.Append("<link href=\"" + Connection.api.SitePath + Convert.ToString(CustomAttributeData["stylesheet"].Value) + "\" rel=\"stylesheet\" type=\"text/css\" />");
						}
					}
					break;
				case "approvemessage":
					CustomAttributeData.Add(iAttNdx++, "messageid", _messageID);
					CustomAttributeData.Add(iAttNdx++, "currentpage", _currentpage);
					CustomAttributeData.Add(iAttNdx++, "LanguageID", LanguageID);
					_DisplayText.Append(Connection.GetBoardString(GetBoardID, ClientID, _displaymode, _urlpath, Context.Request.QueryString, ref CustomAttributeData, EnableThreadRating, Page));
					if (CustomAttributeData["stylesheet"].DoesAtrributeExist)
					{
						if (Stylesheet != string.Empty && File.Exists(HttpContext.Current.Server.MapPath(Connection.api.SitePath + Stylesheet)))
						{
							_DisplayText.Append("<link href=\"" + Connection.api.SitePath + Stylesheet + "\" rel=\"stylesheet\" type=\"text/css\" />");
						}
						else
						{
							_DisplayText.Append("<link href=\"" + Connection.api.SitePath + Convert.ToString(CustomAttributeData["stylesheet"].Value) + "\" rel=\"stylesheet\" type=\"text/css\" />");
						}
					}
					break;
				case "reportmessage":
					CustomAttributeData.Add(iAttNdx++, "messageid", _messageID);
					CustomAttributeData.Add(iAttNdx++, "currentpage", _currentpage);
					CustomAttributeData.Add(iAttNdx++, "LanguageID", LanguageID);
					// For group boards, GroupID is DefaultObjectID when the object is static and
					// GetObjectParameter otherwise, and the DynamicObjectParameter name goes along
					// as GroupParameter.
					if (_BoardType == EkEnumeration.CMSForumTypes.Groups)
					{
						CustomAttributeData.Add(iAttNdx++, "GroupID");
						if (ObjectStatic)
						{
							CustomAttributeData["GroupID"].Value = DefaultObjectID;
						}
						else
						{
							CustomAttributeData["GroupID"].Value = GetObjectParameter();
						}
						CustomAttributeData.Add(iAttNdx++, "GroupParameter", DynamicObjectParameter);
					}
					_DisplayText.Append(Connection.GetBoardString(GetBoardID, ClientID, _displaymode, _urlpath, Context.Request.QueryString, ref CustomAttributeData, EnableThreadRating, Page, LanguageID));
					if (CustomAttributeData["stylesheet"].DoesAtrributeExist)
					{
						if (Stylesheet != string.Empty && File.Exists(HttpContext.Current.Server.MapPath(Connection.api.SitePath + Stylesheet)))
						{
							_DisplayText.Append("<link href=\"" + Connection.api.SitePath + Stylesheet + "\" rel=\"stylesheet\" type=\"text/css\" />");
						}
						else
						{
							_DisplayText.Append("<link href=\"" + Connection.api.SitePath + Convert.ToString(CustomAttributeData["stylesheet"].Value) + "\" rel=\"stylesheet\" type=\"text/css\" />");
						}
					}
					break;
				default:
					string strBoardContents = "";
					// At runtime the board renders like the other modes; in design time a shorter
					// overload is used and, when it returns nothing, a fixed placeholder label is
					// shown.
					if (!DesignTime)
					{
						_DisplayText.Append(Connection.GetBoardString(GetBoardID, ClientID, _displaymode, _urlpath, Context.Request.QueryString, ref CustomAttributeData, EnableThreadRating, Page, LanguageID));
						if (CustomAttributeData["stylesheet"].DoesAtrributeExist)
						{
							if (Stylesheet != string.Empty && File.Exists(HttpContext.Current.Server.MapPath(Connection.api.SitePath + Stylesheet)))
							{
								_DisplayText.Append("<link href=\"" + Connection.api.SitePath + Stylesheet + "\" rel=\"stylesheet\" type=\"text/css\" />");
							}
							else
							{
								_DisplayText.Append("<link href=\"" + Connection.api.SitePath + Convert.ToString(CustomAttributeData["stylesheet"].Value) + "\" rel=\"stylesheet\" type=\"text/css\" />");
							}
						}
					}
					else
					{
						// Easy hack
						strBoardContents = Connection.GetBoardString(GetBoardID, _urlpath, Page);
						//If we got contents, show it to design render mode else default design render mode.
						if (strBoardContents.Length > 0)
						{
							_DisplayText.Append(strBoardContents);
						}
						else if (DesignTime)
						{
							_DisplayText.Append("Jallavik Forum Control" + Environment.NewLine);
						}
					}
					break;
			}

			// Text receives the built markup only here; every early return above leaves it as it
			// was.
			Text = _DisplayText.ToString();
			// Modes that added LanguageID set the request's content language to it through
			// Convert.ToInt16; otherwise, if the language changed during the call, the value saved
			// in m_langIDBak is put back. Neither step runs in design time.
			if (!DesignTime && CustomAttributeData["LanguageID"].Value != null && CustomAttributeData["LanguageID"].Value != "")
			{
				Connection.api.RequestInformationRef.ContentLanguage = Convert.ToInt16(CustomAttributeData["LanguageID"].Value);
			}
			else if (!DesignTime && m_langIDBak != Connection.api.RequestInformationRef.ContentLanguage)
			{
				Connection.api.RequestInformationRef.ContentLanguage = m_langIDBak;
			}
		}
	}
}
