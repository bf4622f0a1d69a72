/*
 * Shows the comments attached to one content item, user or community group, with an add-comment
 * box, and runs every comment action through ASP.NET client callbacks instead of full postbacks.
 * OnInit registers per-instance JavaScript functions that send query-string arguments to
 * RaiseCallbackEvent. That method performs the requested save, delete, approve, reply or selection
 * step, then calls Fill. Fill calls ReadAll, which takes entries from the application cache or the
 * API, and then BuildOutput, which renders them through a markup file, a custom XSLT or the
 * built-in HTML builder. Fields such as _MessageBoard, _Page, pageindex, approveTab, messageId and
 * _replyMessage carry each action's effect into that rendering, and GetCallbackResult returns the
 * error text followed by the encoded HTML.
 */
using System;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.ComponentModel;
using System.Xml;
using Jallavik.Cms;
using Jallavik.Cms.Commerce;
using Jallavik.Cms.Common;
using Jallavik.Cms.Content;
using Jallavik.Cms.Controls;
using Jallavik.Cms.Framework.Content;
using Jallavik.Cms.Framework.Settings.UrlAliasing;
using Jallavik.Cms.UI.CommonUI;
using Newtonsoft.Json;
using System.Text;
using System.Text.RegularExpressions;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.Drawing;

namespace Jallavik.Cms.Controls
{
    /// <summary>
    /// This control is used to show the users an object related message board page.
    /// </summary>
    [DefaultProperty("DefaultObjectID"), ToolboxData("<{0}:MessageBoard runat=server></{0}:MessageBoard>")]
    public class MessageBoard : EkXsltWebPart, System.Web.UI.ICallbackEventHandler
    {
        #region Members

        #region private members

        /// <summary>
        /// The default tag for AWP2
        /// </summary>
        protected string _controlname = "MessageBoard";

        /// <summary>
        /// Stylesheet choice, set to "Use Default" by the constructor and handed to RegisterCSS at
        /// run time, where it selects between the bundled messageboard.css, no CSS, or a custom
        /// path.
        /// </summary>
        private string m_Css;

        /// <summary>
        /// Backs Moderate. AllowModeration falls back to it, and BuildOutput writes its negation
        /// into the [[mod]] token of the rendered text.
        /// </summary>
        private bool _Moderate = false;
        /// <summary>
        /// API content language saved by SetContentLanguage before it switches to LanguageID. Zero
        /// means nothing was saved, and ResetContentLanguage then leaves the API language alone.
        /// </summary>
        private int m_LangIDBak = 0;
        /// <summary>
        /// Written as "True" or "False" into the [[authreq]] token at the end of BuildOutput.
        /// </summary>
        private bool _authreq = false;
        /// <summary>
        /// Backs DefaultObjectID. ObjectID falls back to it when no dynamic query-string value
        /// applies.
        /// </summary>
        private long _ObjectId = 0;
        /// <summary>
        /// Backs ObjectType. User and CommunityGroup boards need the Community license feature in
        /// Fill, and only non-Content boards consult the server-side moderation setting in
        /// AllowModeration.
        /// </summary>
        private Jallavik.Cms.Common.EkEnumeration.MessageBoardObjectType _ObjectType = Jallavik.Cms.Common.EkEnumeration.MessageBoardObjectType.Content;
        /// <summary>
        /// Backs ShowMaxCharacter. Zero turns off the "more" link truncation in MessageBodyHtml.
        /// </summary>
        private int _ShowMaxChar = 0;
        /// <summary>
        /// Backs EnablePaging. When true, ReadAll neither reads from nor writes to the application
        /// cache, and BuildOutput appends the page header and page links.
        /// </summary>
        private bool _EnablePaging = false;
        /// <summary>
        /// Parsed markup template used when MarkupLanguage is set. Only View[0] is read: its
        /// Repeater for each entry and its OuterHtml for the wrapper.
        /// </summary>
        private MarkupData _markupdata;
        /// <summary>
        /// Request values for the markup reader. RaiseCallbackEvent fills it from the callback
        /// argument string; on a normal request BuildOutput falls back to Request.Params.
        /// </summary>
        private NameValueCollection PostBackData;
        /// <summary>
        /// Set by RaiseCallbackEvent so that Fill rebuilds the output during a callback even when
        /// the control is not dirty.
        /// </summary>
        private bool _ExecuteFillOnCallBack = false;
        /// <summary>
        /// Paging state sent to the API. ReadAll and GetUnApprovedList create it with MaxResults as
        /// the page size; it stays null when entries come from the cache, so code reading
        /// TotalRecords or TotalPages only does so with paging enabled.
        /// </summary>
        private Jallavik.Cms.PagingInfo _Page;
        /// <summary>
        /// Entries currently shown. Null means not loaded: ReadAll queries the API only while it is
        /// null, so a callback that preloads the unapproved list through GetUnApprovedList keeps
        /// that list for the render.
        /// </summary>
        private Jallavik.Cms.MessageBoardData[] _MessageBoard;
        /// <summary>
        /// Set at the end of CreateXml so that later calls do not trigger Fill again when no
        /// entries were found.
        /// </summary>
        private bool HasCalledCreateXml = false;
        /// <summary>
        /// Replies of the message in messageId, loaded by the reply, delete and approve callbacks.
        /// GetDefaultDisplayString lists them only under that message.
        /// </summary>
        private Jallavik.Cms.MessageBoardData[] _replyMessage;
        /// <summary>
        /// Parent message whose replies are open or which just received a reply. Zero until a
        /// callback sets it from __ecmid, __parentmessageid or messageId.
        /// </summary>
        private long messageId = 0;

        private bool WrapMe = true;

        /// <summary>
        /// Custom Attribute Collection
        /// </summary>
        private Jallavik.Cms.CustomAttributeList calCustom = new Jallavik.Cms.CustomAttributeList();

        /// <summary>
        /// Backs SpamControlType. RaiseCallbackEvent passes it to the API spam check; the Custom
        /// value hands the final verdict to _CustomSpamHandler.
        /// </summary>
        private Jallavik.Cms.Common.EkEnumeration.MessageBoardSpamControlType _SpamControlType = Jallavik.Cms.Common.EkEnumeration.MessageBoardSpamControlType.None;
        /// <summary>
        /// Backs SpamTimeSpan, the interval passed to both the API spam check and the custom
        /// handler.
        /// </summary>
        private int _SpamTimeSpan = 0;
        /// <summary>
        /// Backs CommentBoxLocation. GetDefaultDisplayString emits the add-comment box before the
        /// list for Top and after it for Bottom.
        /// </summary>
        private Jallavik.Cms.Common.EkEnumeration.MessageBoardCommentBoxLocation _CommentBoxOnLocation = Jallavik.Cms.Common.EkEnumeration.MessageBoardCommentBoxLocation.Bottom;
        /// <summary>
        /// NameValueColl of the url passed into the page
        /// </summary>
        private System.Collections.Specialized.NameValueCollection _urlparams = new System.Collections.Specialized.NameValueCollection();

        /// <summary>
        /// Location of Jallavik in the site
        /// </summary>
        private string _applpath = "";

        /// <summary>
        /// Location of the images directory
        /// </summary>
        private string _imgpath = "";

        /// <summary>
        /// Query-string key read by GetObjectIdParameter. A blank value, or one equal to the
        /// converter's second standard value, makes Static true, and the query string is then
        /// ignored.
        /// </summary>
        private string _ObjectParameter = string.Empty;
        /// <summary>
        /// Encoded HTML built at the end of RaiseCallbackEvent and returned after _Error by
        /// GetCallbackResult.
        /// </summary>
        private string _callbackresult = "";
        /// <summary>
        /// Page number from the __ecmcurrentpage callback argument, shown in the paging header and
        /// passed to AddPageLink. A missing argument converts to 0, which Paging turns into 1.
        /// </summary>
        private int _currentPage = 1;
        /// <summary>
        /// Backs MaxResults and becomes the page size of every PagingInfo built here.
        /// </summary>
        private int _MaxNumber = 10;
        /// <summary>
        /// Page requested from the API. It starts at 1, RaiseCallbackEvent sets it equal to
        /// _currentPage, and it is written into approve links and the hidden page-index input.
        /// </summary>
        private int pageindex = 1;
        /// <summary>
        /// Hidden input markup from SetPageIndex. It is appended to the callback result so the
        /// client scripts can read the current page from the element ClientID_pageindex.
        /// </summary>
        private string hdnPageIndex = "";

        /// <summary>
        /// Cache key for the current board. It is set only inside IsCached and then used by ReadAll
        /// for both the cache read and the cache insert.
        /// </summary>
        private string _identifier = string.Empty;

        /// <summary>
        /// Backs TemplateUserProfile. When set, it takes priority over user aliases and the
        /// workarea profile page for avatar and name links.
        /// </summary>
        private string _templateUserProfile = string.Empty;

        /// <summary>
        /// Backs ProfileParamName, the query key that GetProfileParamName puts in front of "=" and
        /// the user id.
        /// </summary>
        private string _profileParamName = "id";

        private System.Drawing.Color _graphBarColor = System.Drawing.Color.LightBlue;

        private bool showReplyLink = false;

        /// <summary>
        /// Set by the replymessage action when the reply did not need moderation.
        /// GetDefaultDisplayString then shows the success notice under the parent, otherwise the
        /// moderation notice.
        /// </summary>
        private bool replySuccess = false;

        /// <summary>
        /// Working values set by AddMessage for each entry it renders. CommentForReply holds the
        /// last rendered message text, escaped for a JavaScript string, and is read right
        /// afterwards for that entry's reply link.
        /// </summary>
        private string avatarPath = string.Empty;
        private string username = string.Empty;
        private string CommentForReply = string.Empty;

        /// <summary>
        /// Backs MarkupLanguage. Any non-empty value sends BuildOutput down the markup-template
        /// path instead of the XSLT or built-in renderer.
        /// </summary>
        private string _markupLanguage = "";

        #endregion
        #region protected

        /// <summary>
        /// Profile page from Connection.GetWorkareaProfileTemplate("user"). It is loaded only on
        /// the "Builtin" display path and is the third choice for profile links in AddMessage.
        /// </summary>
        private string workareaProfileTemplate = string.Empty;
        /// <summary>
        /// Callback delegate registered through CustomSpamMethod. RaiseCallbackEvent calls it only
        /// when SpamControlType is Custom, and its result replaces the API's spam verdict.
        /// </summary>
        private MessageBoard.CustomSpamHandler _CustomSpamHandler;

        #endregion
        #region delegates
        /// <summary>
        /// Delegate will get called when comments raised for spam
        /// </summary>
        /// <param name="objectId"></param>
        /// <param name="objectType"></param>
        /// <param name="userId"></param>
        /// <param name="messageText"></param>
        /// <param name="interval"></param>
        /// <returns></returns>
        public delegate bool CustomSpamHandler(long objectId, Jallavik.Cms.Common.EkEnumeration.MessageBoardObjectType objectType, long userId, string messageText, int interval);

        #endregion
        #region property

        /// <summary>
        /// Indicates whether the approval tab is active.
        /// </summary>
        private bool approveTab = false;

        /// <summary>
        /// Indicates whether all messages on the current page are selected for approval.
        /// </summary>
        private bool selectApproveMessages = false;

        /// <summary>
        /// Indicates whether all messages are selected for approval.
        /// </summary>
        private bool selectAllMessages = false;

        #endregion
        #endregion

        #region Controls
        /// <summary>
        /// Constructor for message board control.
        /// </summary>
        public MessageBoard()
        {
            // These defaults match the DefaultValue attributes of DisplayXslt and Stylesheet.
            // "Builtin" routes BuildOutput to GetDefaultDisplayString.
            _displayXsltValue = "Builtin";
            m_Css = "Use Default";
        }

        /// <summary>
        /// Gets or sets the markup language used for control rendering.
        /// </summary>
        [Bindable(true)]
        [Category("Jallavik")]
        [DefaultValue("")]
        [Description("Enter the name of a markup file that manages the display of this server control.")]
        public string MarkupLanguage
        {
            get
            {
                return _markupLanguage;
            }
            set
            {
                // Marks the control dirty before storing, then DesignTimeFill so a designer
                // preview reflects the new markup file. The other setters follow the same
                // SetDirty-then-refresh pattern.
                SetDirty();
                _markupLanguage = value;
                DesignTimeFill();
            }
        }

        /// <summary>
        /// Gets or sets the maximum number of result.
        /// </summary>
        [Bindable(true)]
        [Category("Jallavik")]
        [Personalizable]
        [DefaultValue(10)]
        [Description("The maximum number of results to fetch. If set to zero, there is no limit.")]
        public int MaxResults
        {
            get
            {
                return _MaxNumber;
            }
            set
            {
                // Negative values and unchanged values are ignored. For example, setting -5 leaves
                // the page size at 10 and does not dirty the control.
                if (_MaxNumber != value && value >= 0)
                {
                    _MaxNumber = value;
                    SetDirty();
                    DesignTimeFill();
                }
            }
        }

        /// <summary>
        /// Gets or sets the maximum number of character to display.
        /// </summary>
        [Bindable(true)]
        [Category("Jallavik")]
        [Personalizable]
        [DefaultValue(0)]
        [Description("The maximum number of characters to display in the message. If the number of characters in the message surpasses the number set in this property, a “more...” link appears. Clicking this link displays the full text of the message.")]
        public int ShowMaxCharacter
        {
            get
            {
                return _ShowMaxChar;
            }
            set
            {
                // Same guard as MaxResults. A value of 0 turns truncation off, because
                // MessageBodyHtml truncates only when the limit is above zero and the text is
                // longer.
                if (_ShowMaxChar != value && value >= 0)
                {
                    _ShowMaxChar = value;
                    SetDirty();
                    DesignTimeFill();
                }
            }
        }

        /// <summary>
        /// Gets or sets CSS files.
        /// </summary>
        [Bindable(true)]
        [Category("Jallavik")]
        [Personalizable]
        [DefaultValue("Use Default")]
        [TypeConverterAttribute(typeof(CssTypeConverter))]
        [Description("Sets the Css for the control. Select either 'Use Default', 'None', or enter a path to a custom Css file. The location can be relative or absolute.")]
        public string Stylesheet
        {
            get
            {
                return m_Css;
            }
            set
            {
                // No refresh call here. The value is used only when RegisterCssTag runs during
                // OnInit at run time.
                m_Css = value;
                SetDirty();
            }
        }

        /// <summary>
        /// Gets or sets the dynamic parameter to specified the data to be displayed.
        /// </summary>
        [Bindable(true)]
        [Category("Jallavik")]
        [DefaultValue("")]
        [Personalizable]
        [TypeConverter(typeof(DynamicContentIDTypeConverter))]
        [Description("Gets or sets the Querystring parameter to read a object ID dynamically. To use the default object ID, leave blank.")]
        public string DynamicObjectParameter
        {
            get
            {
                return _ObjectParameter;
            }
            set
            {
                // Validated by the base class before it is stored, because the value is used as a
                // query-string key in GetObjectIdParameter.
                this.CheckForSpecialChars("DynamicObjectParameter", value);
                _ObjectParameter = value;
                SetDirty();
            }
        }

        /// <summary>
        /// Gets or sets the amount of time in second the server control data is cached.
        /// </summary>
        [Bindable(true)]
        [Category("Jallavik")]
        [Personalizable]
        [DefaultValue(0)]
        [Description("Sets the amount of time the server control’s data is cached. The default is 0 (zero). This is the amount of time, in seconds, a control’s data is cached. For example, if you want to cache the data for five minutes, you set the CacheInterval property to 300 (three hundred).")]
        public virtual double CacheInterval
        {
            get
            {
                return _cacheIntervalValue;
            }
            set
            {
                // Seconds passed to ApplicationCache.Insert in ReadAll. Caching applies only at
                // run time with paging off.
                if (_cacheIntervalValue != value)
                {
                    _cacheIntervalValue = value;
                    SetDirty();
                    DesignTimeFill();
                }
            }
        }

        /// <summary>
        /// Gets or sets if to enable paging.
        /// </summary>
        [Bindable(true)]
        [Category("Jallavik")]
        [Personalizable]
        [DefaultValue(false)]
        [Description("Enables paging if total records exceeds MaxResult value. This property, in conjunction with the MaxResults property, lets site visitors view an unlimited number of document items while controlling the amount of screen space. To accomplish this, the display is limited to the number set in the MaxResults property. If you set this property to true, and the number of items exceeds the MaxResults number, navigation aids appear below the last item.")]
        public bool EnablePaging
        {
            get
            {
                return _EnablePaging;
            }
            set
            {
                // Switching paging also changes caching, since ReadAll uses the cache only while
                // paging is off.
                if (_EnablePaging != value)
                {
                    _EnablePaging = value;
                    SetDirty();
                    DesignTimeFill();
                }
            }
        }

        /// <summary>
        /// Gets or sets the xslt file to transform the data with.
        /// </summary>
        [Bindable(true)]
        [Category("Jallavik")]
        [Personalizable]
        [DefaultValue("Builtin")]
        [TypeConverter(typeof(XsltMessageBoardDataTypeConverter))]
        [Description("The Xslt to use to render the control (optional)")]
        public override string DisplayXslt
        {
            get
            {
                return _displayXsltValue;
            }
            set
            {
                // Compared case-insensitively with "Builtin" and exactly with "None" in
                // BuildOutput. Any other non-empty value is treated as an XSLT for
                // GetDisplayString.
                if (_displayXsltValue != value)
                {
                    SetDirty();
                    _displayXsltValue = value;
                    DesignTimeFill();
                }
            }
        }

        /// <summary>
        /// Gets or sets the default object id of the message board.
        /// </summary>
        [Bindable(true)]
        [Category("Jallavik")]
        [DefaultValue(0)]
        [Description("The default object ID for this control to use when there is no matching dynamic parameter value passed.")]
        public long DefaultObjectID
        {
            get
            {
                return _ObjectId;
            }
            set
            {
                // Only an actual change dirties the control and refreshes the designer preview.
                if (_ObjectId != value)
                {
                    SetDirty();
                    _ObjectId = value;
                    DesignTimeFill();
                }
            }
        }

        /// <summary>
        /// Gets or sets the message object type.
        /// </summary>
        [Bindable(true)]
        [Category("Jallavik")]
        [DefaultValue(Jallavik.Cms.Common.EkEnumeration.MessageBoardObjectType.Content)]
        [Description("Select the type of object with which this control is associated. Choices are: Content, User and CommunityGroup.")]
        public Jallavik.Cms.Common.EkEnumeration.MessageBoardObjectType ObjectType
        {
            get
            {
                return _ObjectType;
            }
            set
            {
                // Changing the type also changes the cache key from GetIdentifier and the license
                // check in Fill.
                if (_ObjectType != value)
                {
                    SetDirty();
                    _ObjectType = value;
                    DesignTimeFill();
                }
            }
        }

        /// <summary>
        /// Gets or sets a url two opens when the message board user name link is clicked.
        /// </summary>
        [Category("Jallavik")]
        [TypeConverter(typeof(string))]
        [DefaultValue("")]
        [Description("The URL to launch a new window with, when a member clicks the display-name shown in the messages' browse users screen (used to get more information on a potential message recipient). Optional.")]
        public string TemplateUserProfile
        {
            get
            {
                return this._templateUserProfile;
            }
            set
            {
                // Used as a path relative to Connection.api.SitePath. GetProfileParamName then
                // adds "?" or "&" depending on whether it already contains "?".
                this._templateUserProfile = value;
                this.SetDirty();
            }
        }

        /// <summary>
        /// Gets or sets a querystring parameter to pass to a url when a message board user name is clicked.
        /// </summary>
        [Category("Jallavik")]
        [TypeConverter(typeof(string))]
        [Description("The parameter name to pass on the querystring to the profile and location pages, which will be set to the ID of the user that was clicked on.")]
        [DefaultValue("id")]
        public string ProfileParamName
        {
            get
            {
                return this._profileParamName;
            }
            set
            {
                // Joined after TemplateUserProfile or the workarea profile page as name=userId,
                // for example "?id=17" with the default name.
                this._profileParamName = value;
                this.SetDirty();
            }
        }

        /// <summary>
        /// Gets or sets if the message board moderation is enabled or disabled.
        /// </summary>
        [Bindable(true)]
        [Category("Jallavik")]
        [DefaultValue(false)]
        [Description("This property indicates if the messages are to be moderated by the administrator of the site.")]
        public bool Moderate
        {
            get
            {
                return _Moderate;
            }
            set
            {
                // For Content boards this alone decides moderation. User and group boards also
                // moderate when the server reports the board as moderated (see AllowModeration).
                _Moderate = value;
                SetDirty();
            }
        }

        /// <summary>
        /// Gets or sets the spam control type for a comment.
        /// </summary>
        [Bindable(true)]
        [Category("Jallavik")]
        [DefaultValue(Jallavik.Cms.Common.EkEnumeration.MessageBoardSpamControlType.None)]
        [Description("This property prevents spamming of the message board.")]
        public Jallavik.Cms.Common.EkEnumeration.MessageBoardSpamControlType SpamControlType
        {
            get
            {
                return _SpamControlType;
            }
            set
            {
                // Read on every callback, not only on saves, because RaiseCallbackEvent runs the
                // spam check before it dispatches any action.
                _SpamControlType = value;
                SetDirty();
            }
        }

        /// <summary>
        /// Gets or sets the time interval between two comment.
        /// This property is use for spam control.
        /// </summary>
        [Bindable(true)]
        [Category("Jallavik")]
        [DefaultValue(0)]
        [Description("This property sets the time for spam control in seconds.")]
        public int SpamTimeSpan
        {
            get
            {
                return _SpamTimeSpan;
            }
            set
            {
                // Passed as the interval to both Connection.IsSpamMessageBoard and the custom spam
                // handler.
                _SpamTimeSpan = value;
                SetDirty();
            }
        }

        /// <summary>
        /// Gets or sets the location of the new comment text area.
        /// </summary>
        [Bindable(true)]
        [Category("Jallavik")]
        [DefaultValue(Jallavik.Cms.Common.EkEnumeration.MessageBoardCommentBoxLocation.Bottom)]
        [Description("This property will place the Add Comments TextArea on top or bottom.")]
        public Jallavik.Cms.Common.EkEnumeration.MessageBoardCommentBoxLocation CommentBoxLocation
        {
            get
            {
                return _CommentBoxOnLocation;
            }
            set
            {
                // Only GetDefaultDisplayString reads this. The markup-template path places the
                // comment box wherever the template puts placeholder {11}.
                _CommentBoxOnLocation = value;
                SetDirty();
            }
        }
        #endregion

        #region public functions
        #region protected
        /// <summary>
        /// Saves the message language retrieved from Request in the API.
        /// </summary>
        protected void SetContentLanguage()
        {
            // A non-zero LanguageID switches the API to that language and saves the previous one
            // for ResetContentLanguage. Otherwise the current API language is kept and copied to
            // the support API so both query in the same language.
            if (LanguageID != 0)
            {
                m_LangIDBak = Connection.api.ContentLanguage;
                Connection.api.ContentLanguage = LanguageID;
            }
            else
            {
                Connection.api.ContentLanguage = Connection.api.ContentLanguage;
                Connection.apiSupport.ContentLanguage = Connection.api.ContentLanguage;
            }
        }

        /// <summary>
        /// Restores saved language back to its oringinal state.
        /// </summary>
        protected void ResetContentLanguage()
        {
            // Restores only when SetContentLanguage saved a language. Callers pair the two around
            // data access, as ReadAll does.
            if (m_LangIDBak != 0)
            {
                Connection.api.ContentLanguage = m_LangIDBak;
            }
        }

        /// <summary>
        /// Saves a message using the API.
        /// </summary>
        /// <param name="_data">MessageBoardData: An item of data to be saved.</param>
        /// <returns>Retuns MessageBoardData: The saved item.</returns>
        private Jallavik.Cms.MessageBoardData SaveMessage(Jallavik.Cms.MessageBoardData _data)
        {
            // The moderation flag comes from AllowModeration, so user and group boards that the
            // server marks as moderated are saved as moderated even when Moderate is false.
            return Connection.SaveMessage(_data, this.AllowModeration());
        }

        /// <summary>
        /// Gets the object id of the assocaited object.
        /// </summary>
        protected long ObjectID
        {
            // Resolution order: at design time DefaultObjectID; on a static board DefaultObjectID,
            // except that a User board with DefaultObjectID 0 uses the signed-in user; on a
            // dynamic board the query-string value, falling back the same way when it yields 0.
            // For example, with DynamicObjectParameter "id", "?id=42" gives 42, while "?id=abc"
            // gives 0 from GetObjectIdParameter and so DefaultObjectID.
            get
            {
                if (DesignTime)
                {
                    return DefaultObjectID;
                }
                else
                {
                    if (Static)
                    {
                        if (this._ObjectType == Jallavik.Cms.Common.EkEnumeration.MessageBoardObjectType.User && DefaultObjectID == 0)
                        {
                            return Connection.UserID();
                        }
                        else
                        {
                            return DefaultObjectID;
                        }
                    }
                    else
                    {
                        long _a = GetObjectIdParameter();
                        if (_a == 0)
                        {
                            if (_ObjectType == Jallavik.Cms.Common.EkEnumeration.MessageBoardObjectType.User && DefaultObjectID == 0)
                            {
                                return Connection.UserID();
                            }
                            else
                            {
                                return DefaultObjectID;
                            }
                        }
                        else
                        {
                            return _a;
                        }

                    }
                }
            }
        }

        /// <summary>
        /// Deletes a message using the API.
        /// </summary>
        /// <param name="_MessageId">long: The ID of the message to delete.</param>
        /// <returns>true after delete, false if not deleted.</returns>
        private bool DeleteMessageEntry(long _MessageId)
        {
            // Only used for top-level entries. Replies are deleted in RaiseCallbackEvent with the
            // parent id and the Reply object type.
            return Connection.DeleteMessageBoardEntry(_MessageId, this.ObjectID, this.ObjectType, this.AllowModeration());
        }

        /// <summary>
        /// Gets the identifier used to retrieve cached items.
        /// </summary>
        /// <returns>string: Identifier</returns>
        private string GetIdentifier()
        {
            // Key parts are object type, resolved object id and language. For example, a Content
            // board for object 42 in language 1 gives "messageboard_Content_42_1".
            return "messageboard_" + this.ObjectType + "_" + this.ObjectID + "_" + this.LanguageID;
        }

        /// <summary>
        /// Checks if the data is cached.
        /// </summary>
        /// <returns>Returns true if cached, otherwise, false.</returns>
        protected override bool IsCached()
        {
            // Besides answering, this stores the key in _identifier. ReadAll relies on that: its
            // insert runs under the same run-time and no-paging conditions that made it evaluate
            // IsCached first.
            bool _returnvalue = false;
            this._identifier = this.GetIdentifier();
            if (Cache.GetCache(this._identifier) != null)
            {
                _returnvalue = true;
            }
            return _returnvalue;
        }

        /// <summary>
        /// Fills all the message data.
        /// </summary>
        protected void ReadAll()
        {
            if (!DesignTime)
            {
                // Switches the API language before reading so entries come back in LanguageID.
                // ResetContentLanguage at the end restores the previous language.
                SetContentLanguage();

                //Retrieve from cache
                if ((RunTime) && (EnablePaging == false) && IsCached() && Cache.Cacheable(false))
                {
                    this._MessageBoard = Jallavik.Cms.Common.Cache.ApplicationCache.Get<Jallavik.Cms.MessageBoardData[]>(this._identifier);
                }

                // Null means no cache hit and no entries preloaded by a callback. A list already
                // set by GetUnApprovedList is left as it is.
                if (this._MessageBoard == null)
                {
                    string _appPath = Connection.api.AppPath;
                    // A fresh PagingInfo on each read, with MaxResults as the page size and
                    // pageindex as the requested page. The API fills in TotalRecords and
                    // TotalPages, which the rendering reads.
                    this._Page = new Jallavik.Cms.PagingInfo(this.MaxResults);
                    this._Page.CurrentPage = pageindex;
                    this._MessageBoard = Connection.GetAllMessageBoardEntries(this.ObjectID, this._ObjectType, this._Page, this.AllowModeration());
                    // True for site administrators and for users the API reports as admins of this
                    // board.
                    this.showReplyLink = Connection.api.IsAdmin() || Connection.IsUserMessageBoardAdmin(this.ObjectID, this.ObjectType, Connection.api.UserId);
                    //Cache data if enabled
                    if ((this.RunTime) && (this.EnablePaging == false) && (this._MessageBoard != null))
                    {
                        if (this.Cache.Cacheable(false))
                        {
                            Jallavik.Cms.Common.Cache.ApplicationCache.Insert(this._identifier, this._MessageBoard, this.CacheInterval);
                        }
                    }
                }
                ResetContentLanguage();
            }
        }

        /// <summary>
        /// Gets the message board object id.
        /// </summary>
        /// <returns>long the message board object id.</returns>
        private long GetObjectIdParameter()
        {
            // Any conversion error, such as a non-numeric or too-large value, yields 0, which
            // ObjectID treats as "use the default".
            try
            {
                if (this.Page.Request.QueryString[this.DynamicObjectParameter] != null)
                {
                    return Convert.ToInt64(this.Page.Request.QueryString[this.DynamicObjectParameter]);
                }
                else
                {
                    // Without the query-string key, a User board shows the signed-in user's board;
                    // other types return 0.
                    if (this.ObjectType == Jallavik.Cms.Common.EkEnumeration.MessageBoardObjectType.User)
                    {
                        return Connection.api.UserId;
                    }
                    else
                    {
                        return 0;
                    }
                }
            }
            catch
            {
                return 0;
            }
        }
        #endregion
        #region public

        /// <summary>
        /// Determines if the databind is static or dynamic.
        /// </summary>
        protected bool Static
        {
            get
            {
                // Static when the parameter is blank or equals the second entry of the converter's
                // standard values; the query string is then never consulted.
                DynamicContentIDTypeConverter converter = new DynamicContentIDTypeConverter();
                TypeConverter.StandardValuesCollection values = new TypeConverter.StandardValuesCollection(converter.GetStandardValues());
                if ((values[1].ToString() == this.DynamicObjectParameter.Trim()) || (this.DynamicObjectParameter.Trim() == string.Empty))
                {
                    return true;
                }
                return false;
            }
        }

        /// <summary>
        /// Registers the CSS tag for the page in runtime.
        /// </summary>
        protected void RegisterCssTag()
        {
            // Only at run time, so the designer registers no stylesheets.
            if (RunTime == true)
            {
                // The Stylesheet value decides whether the default messageboard.css, nothing, or a
                // custom file is linked; the managed message board stylesheet is registered as
                // well.
                this.RegisterCSS(this.Stylesheet, "Messageboard", Connection.GetApplicationPath() + "csslib/messageboard.css");
                Jallavik.Cms.API.Css.RegisterCss(this, Jallavik.Cms.API.Css.ManagedStyleSheet.JallavikMessageBoardCss);
            }
        }
        #endregion
        #region Fill

        /// <summary>
        /// Invokes the Onit function.
        /// </summary>
        /// <param name="e"></param>
        protected override void OnInit(System.EventArgs e)
        {
            // Cleared before base.OnInit runs. In this class data is read when Fill is called from
            // RenderContents, CreateXml or RaiseCallbackEvent.
            DoInitFill = false;
            // Scripts are registered only on full page requests; a callback response cannot add
            // script blocks to the page.
            if (this.RunTime && !this.Page.IsCallback)
            {
                Jallavik.Cms.API.JS.RegisterJS(this, Jallavik.Cms.API.JS.ManagedScript.JallavikJqueryJS);
                Jallavik.Cms.API.JS.RegisterJSInclude(this, Jallavik.Cms.CommonApi.Current.ApplicationPath + "/java/ajax.js", "AjaxScript");
                Jallavik.Cms.API.JS.RegisterJSInclude(this, Connection.GetApplicationPath() + "java/MessageBoard.js", "JallavikMessageBoardJs");
                RegisterCssTag();
                Jallavik.Cms.API.JS.RegisterJS(this, Jallavik.Cms.API.JS.ManagedScript.JallavikJS);

                StringBuilder js = new StringBuilder();
                // Passes this instance's ClientID and localized labels to the client-side
                // MessageBoard script, which uses them for the comment and reply UI.
                js.Append("Jallavik.MessageBoard.Init('" + ClientID + "', '" + Connection.GetMessage("comment text") + "', '" + Connection.GetMessage("generic max character") + "', '" + Connection.GetMessage("generic cancel") + "', '" + Connection.GetMessage("lbl reply") + "');");
                js.Append("Jallavik.MessageBoard.replyAlertresource='" + Connection.GetMessage("js err reply") + "';");

                // The key includes ClientID so that several boards on one page each register their
                // own init block.
                Jallavik.Cms.API.JS.RegisterJSBlock(this, js.ToString(), "MessageBoardInitJS_" + ClientID);

                // Client-side call that starts an ASP.NET callback to this control with the
                // JavaScript variables args and context. Responses go to IAjax.DisplayResult and
                // failures to IAjax.DisplayError; the last argument sets useAsync to false.
                string _FillLink = this.Page.ClientScript.GetCallbackEventReference(this, "args", "IAjax.DisplayResult", "context", "IAjax.DisplayError", false);
                // Each generated function is defined only if window does not already have it, and
                // its name ends in ClientID, so boards do not overwrite each other. Every function
                // sends context+"&"+args, which puts the control id and action keys in front of
                // the form values. Several also read the hidden ClientID_pageindex field and add
                // __ecmcurrentpage so the server stays on the displayed page; _CommentValidate
                // refuses an empty textarea and disables the AddCommentBtn button before sending.
                StringBuilder _PostbackJS = new StringBuilder();

                //_LoadMessageBoard
                _PostbackJS.Append("if (\"undefined\" == typeof window._LoadMessageBoard" + this.ClientID + "){ " +
                "window._LoadMessageBoard" + this.ClientID + " = function(args,context){args=context+\"&\"+args;" + _FillLink + "}}\n ");
                //_DeleteMessageEntry
                _PostbackJS.Append("if (\"undefined\" == typeof window._DeleteMessageEntry" + this.ClientID + "){" +
                "window._DeleteMessageEntry" + this.ClientID + " = function(args,context){var answer =\"\";" +
                "answer=confirm(\"" + string.Format(GetMsg("js:Are you sure you want to delete this comment?", "Are you sure you want to delete this comment?")) + "\");" +
                "if(answer){var pageIndx=\"1\";" +
                "if (document.getElementById(\"" + this.ClientID + "_pageindex\") != null ) " +
                "{pageIndx = document.getElementById(\"" + this.ClientID + "_pageindex\").value; args=args+\"&__ecmcurrentpage=\"+pageIndx; }args=context+\"&\"+args;" + _FillLink + "} else {return false;}}}\n");
                //_ShowMessageBoard
                _PostbackJS.Append("if (\"undefined\" == typeof window._ShowMessageBoard" + this.ClientID + "){" +
                "window._ShowMessageBoard" + this.ClientID + " = function(args,context){args=context+\"&\"+args;" + _FillLink + "}}\n  ");
                //_GoBack
                _PostbackJS.Append("if (\"undefined\" == typeof window._GoBack" + this.ClientID + "){" +
                "window._GoBack" + this.ClientID + " = function(args,context){args=context+\"&\"+args;" + _FillLink + "}}\n ");
                //_ApproveMessageEntry
                _PostbackJS.Append("if (\"undefined\" == typeof window._ApproveMessageEntry" + this.ClientID + "){" +
                "window._ApproveMessageEntry" + this.ClientID + " = function(args,context){args=context+\"&\"+args;" + _FillLink + "}}\n ");
                //_CommentValidate
                _PostbackJS.Append("if (\"undefined\" == typeof window._CommentValidate" + this.ClientID + "){" +
                "window._CommentValidate" + this.ClientID + " = function(uniqueid,context){var sName = 'ContributionText' + uniqueid;" +
                "var iNameLen=document.getElementById(sName).value;if(iNameLen.length>0){" +
                "var bAddComment = document.getElementById(\"AddCommentBtn\");bAddComment.disabled=true;" +
                "_LoadMessageBoard" + this.ClientID + "(IAjax.getArguements(),context);}else{" +
                "alert(\"" + Connection.api.EkMsgRef.GetMessage("js required comment fields2") + "\");return false;}}}\n ");
                //_GetReplyMessages
                _PostbackJS.Append("if (\"undefined\" == typeof window._GetReplyMessages" + this.ClientID + "){" +
                "window._GetReplyMessages" + this.ClientID + " = function(args,context){$jallavik('.ekMsgBoardReplyText').empty();" +
                "var pageIndx=\"1\";if (document.getElementById(\"" + this.ClientID + "_pageindex\") != null ) {pageIndx = document.getElementById(\"" + this.ClientID + "_pageindex\").value; args=args+\"&__ecmcurrentpage=\"+pageIndx; }args=context+\"&\"+args;" + _FillLink + "}}\n ");
                //_PostReplyMessages
                _PostbackJS.Append("if (\"undefined\" == typeof window._PostReplyMessages" + this.ClientID + "){" +
                "window._PostReplyMessages" + this.ClientID + " = function(args,context){" +
                "var pageIndx=\"1\";if (document.getElementById(\"" + this.ClientID + "_pageindex\") != null ) {pageIndx = document.getElementById(\"" + this.ClientID + "_pageindex\").value; args=args+\"&__ecmcurrentpage=\"+pageIndx; }args=context+\"&\"+args;" + _FillLink + "}}\n ");
                //_CloseReplyMessages
                _PostbackJS.Append("if (\"undefined\" == typeof window._CloseReplyMessages" + this.ClientID + "){" +
                "window._CloseReplyMessages" + this.ClientID + " = function(args,context){" +
                "var pageIndx=\"1\";if (document.getElementById(\"" + this.ClientID + "_pageindex\") != null ) {pageIndx = document.getElementById(\"" + this.ClientID + "_pageindex\").value; args=args+\"&__ecmcurrentpage=\"+pageIndx; }args=context+\"&\"+args;" + _FillLink + "}}\n ");

                //_LoadApproveTabMessages
                _PostbackJS.Append("if (\"undefined\" == typeof window._LoadApproveTabMessages" + this.ClientID + "){" +
                "window._LoadApproveTabMessages" + this.ClientID + " = function(args,context) {args=context+\"&\"+args;" + _FillLink + "}}\n ");
                //_SelectApproveTabMessages
                _PostbackJS.Append("if (\"undefined\" == typeof window._SelectApproveTabMessages" + this.ClientID + "){" +
                "window._SelectApproveTabMessages" + this.ClientID + " = function(args,context){" +
                "var pageIndx=\"1\";if (document.getElementById(\"" + this.ClientID + "_pageindex\") != null ) {pageIndx = document.getElementById(\"" + this.ClientID + "_pageindex\").value; args=args+\"&__ecmcurrentpage=\"+pageIndx; }args=context+\"&\"+args;" + _FillLink + "}}\n ");

                // _ApproveMessages collects the ids of checked checkboxes whose id starts with
                // ClientID_chkApproveMsg into a comma list sent as _itemlist, or shows an alert
                // when none are checked. For example, with two boxes checked for messages 5 and 9
                // on board B1 it sends "_itemlist=B1_chkApproveMsg5,B1_chkApproveMsg9", which
                // RaiseCallbackEvent turns back into 5 and 9.
                _PostbackJS.Append("if (\"undefined\" == typeof window._ApproveMessages" + this.ClientID + "){" +
                        "window._ApproveMessages" + this.ClientID + "= function (args,context) { " +
                        "var pageIndx=\"1\";if (document.getElementById(\"" + this.ClientID + "_pageindex\") != null ) {pageIndx = document.getElementById(\"" + this.ClientID + "_pageindex\").value; args=args+\"&__ecmcurrentpage=\"+pageIndx; };" +
                        "var approveList = ''; " +
                        "var e=document.getElementsByTagName(\"input\");" +
                        "for(var i=0; i < e.length; i++) { " +
                           "if (e[i].type == \"checkbox\" && e[i].checked == true && e[i].id.indexOf(\"" + this.ClientID + "_chkApproveMsg\") == 0)" +
                           "{" +
                              "if (approveList == \"\") { approveList = e[i].id; }" +
                              " else { approveList = approveList + \",\" + e[i].id; }" +
                           "}" +
                        "};" +
                        "if(approveList == \"\"){" +
                           "alert('" + Connection.api.EkMsgRef.GetMessage("js select message to approve") + "');" +
                        "}else{" +
                           "args=context+\"&\"+args+\"&_itemlist=\"+approveList;" + _FillLink + "" +
                        "}" +
                  "}} \n");

                // All generated functions go in one block keyed by ClientID, registered after the
                // shared scripts they call.
                Jallavik.Cms.API.JS.RegisterJSBlock(this, _PostbackJS.ToString(), this.ClientID + "_JS");
            }
            // Called after the script registration, so the base class initializes with this
            // control's scripts already queued.
            base.OnInit(e);
        }

        /// <summary>
        /// Sets the object id and context cookie before calling the base Fill method.
        /// </summary>
        public override void Fill()
        {
            // User and CommunityGroup boards need the Community license feature. Without it an
            // error message replaces the output and Dirty is cleared so that later Fill calls skip
            // the rebuild.
            switch (this.ObjectType)
            {
                case EkEnumeration.MessageBoardObjectType.User:
                case EkEnumeration.MessageBoardObjectType.CommunityGroup:
                    if (!Connection.IsFeatureEnable(Jallavik.Cms.DataIO.LicenseManager.Feature.Community, RunTime))
                    {
                        if (DesignTime)
                        {
                            // At design time the message becomes the visible text; at run time it
                            // goes into _Error, which callbacks return before the rendered text.
                            Text = string.Format(Connection.GetMessage("feature locked error"));
                        }
                        else
                        {
                            this._Error = string.Format(Connection.GetMessage("feature locked error"));
                        }
                        Dirty = false;
                        return;
                    }
                    break;
            }

            // Rebuilds only when the control is dirty and the base callback check allows it, or
            // when RaiseCallbackEvent forced a rebuild. The order matters: ReadAll loads
            // _MessageBoard and _Page, BuildOutput renders them, and SetClean stops a second
            // render in the same request from fetching again.
            if ((this.Dirty && this.CallBackCheck()) || this._ExecuteFillOnCallBack)
            {
                this._FillCount++;
                ReadAll();
                BuildOutput();
                SetClean();
            }
        }

        /// <summary>
        /// Wraps the output in a content rating control, if appropriate.
        /// </summary>
        /// <param name="Html">String. Code to wrap.</param>
        /// <returns>String. The wrapped code.</returns>
        public override string Wrap(string Html)
        {
            // Only at run time. The HTML becomes the menu content of a toolbar object with the
            // content rating display type; any exception returns the HTML unwrapped.
            if (this.RunTime)
            {
                try
                {

                    Jallavik.Cms.ToolBar.EkWebMenu _menuobj = (Jallavik.Cms.ToolBar.EkWebMenu)Connection.api.CreateToolbarObj();
                    _menuobj.MenuContent.Append(Html);
                    // The object title joins host, requested URL, ClientID and ID, giving each
                    // board instance on each page its own title.
                    _menuobj.ObjectInformation.ObjectTitle = (this.Context.Request.ServerVariables["HTTP_HOST"] + this.Context.Request.ServerVariables["URL"] + this.ClientID + this.ID);
                    _menuobj.ObjectInformation.ObjectLanguage = Connection.api.RequestInformationRef.ContentLanguage;
                    _menuobj.DisplayType.DisplayType = _menuobj.DisplayType.ContentRating;

                    return _menuobj.Render().ToString();
                }
                catch
                {
                    return Html;
                }
            }
            else
            {
                return Html;
            }
        }

        /// <summary>
        /// Renders the control.
        /// </summary>
        /// <param name="writer">HTMLTextWriter object to write to.</param>
        protected override void Render(HtmlTextWriter writer)
        {
            // Adds no rendering of its own; the output comes from the base class, which calls
            // RenderContents below.
            base.Render(writer);
        }

        /// <summary>
        /// Modifies the string passed in to support "more" links.
        /// </summary>
        /// <param name="stringIn">String. A string to modify.</param>
        /// <param name="maxLength">Int. Max character length.</param>
        /// <returns></returns>
        protected string makeMoreLink(String stringIn, Int32 maxLength)
        {
            // TrimToLastWholeWord supplies the visible head, breaking at spaces within maxLength,
            // and Substring takes everything after it as the hidden tail. This only works when the
            // head is a prefix of the input. For example, if the head is "one two" the tail "
            // three" goes into the ekHid span. Clicking "more" clears the ellipsis and unhides the
            // tail; clicking "less" restores both.
            string splitterStr = " ";
            string resultsFullStr = Jallavik.Cms.Common.EkFunctions.TrimToLastWholeWord(stringIn, splitterStr, maxLength);
            string remainingFullStr = stringIn.Substring(resultsFullStr.Length);

            StringBuilder displayStr = new StringBuilder();

            displayStr.Append(resultsFullStr);
            displayStr.Append("<span class=\"ekMore\">");
            displayStr.Append("<span class=\"ekMoreEllipsis\"> &#133;</span>"); //ellipsis
            displayStr.Append("<span class=\"ekMoreLink\" onclick=\"this.parentNode.childNodes[0].firstChild.nodeValue='';this.className='ekMoreLinkOff';this.parentNode.lastChild.className='ekNotHidden';\">" + Connection.api.EkMsgRef.GetMessage("generic more") + "<span class=\"ekMoreArrow\">&#187;</span></span>"); //>> points right
            displayStr.Append("<span class=\"ekHid\">");
            displayStr.Append(remainingFullStr);
            displayStr.Append("<span class=\"ekLessLink\" onclick=\"this.parentNode.parentNode.childNodes[0].firstChild.nodeValue=' &#133;';this.parentNode.parentNode.childNodes[1].className='ekMoreLink';this.parentNode.className='ekHid';\"><span class=\"ekLessArrow\">&#171;</span>" + Connection.api.EkMsgRef.GetMessage("generic less") + "</span>"); //<< points left
            displayStr.Append("</span>");
            displayStr.Append("</span>");
            // Newlines in both head and tail become br tags and carriage returns are dropped, so
            // the hidden part keeps its line breaks.
            return displayStr.ToString().Replace("\n", "<br />").Replace("\r", "");
        }

        /// <summary>
        /// The HTML for an HTML-encoded message body. A body longer than ShowMaxCharacter is cut
        /// with a "more" link; URLs and e-mail addresses become links and line breaks become br
        /// tags.
        /// </summary>
        private string MessageBodyHtml(string encodedText)
        {
            // Truncation applies only when ShowMaxCharacter is above zero and the encoded text is
            // longer than it, so entities such as &amp; count toward the limit with their full
            // length.
            if (encodedText.Length > ShowMaxCharacter && ShowMaxCharacter > 0)
            {
                // makeMoreLink has already turned newlines into br tags. A newline is put back
                // after each one because the ConvertURLs patterns match only at the start or after
                // whitespace, so an address right after a line break still becomes a link.
                return ConvertURLs(this.makeMoreLink(encodedText, ShowMaxCharacter).Replace("<br />", "<br />\n"));
            }
            return ConvertURLs(encodedText).Replace("\n", "<br />").Replace("\r", "");
        }

        /// <summary>
        /// Modifies the string passed in by setting any URLs to HTML links.
        /// </summary>
        /// <param name="m">Match. Regex match object.</param>
        /// <returns>String. URL text formatted into an HMTL A tag.</returns>
        protected string URLLinkFormat(System.Text.RegularExpressions.Match m)
        {
            // The pattern's first group can capture one leading space, tab, CR or LF. It is
            // removed so the address alone goes into the href, title and link text, and it is put
            // back in front of the anchor so the spacing is kept.
            string hrefStr = m.ToString();
            string replaceStr = "";
            string leadingChar = hrefStr.Substring(0, 1); //leading character, will be macro (tab, space, CR, LF) if match started at beginning of URL

            //If we matched the leading space, remove it temporarily
            string matchPattern = "[ \\t\\r\\n]";
            // A match that starts at the beginning of the text has no leading whitespace, so the
            // first character belongs to the address and stays in it.
            if (System.Text.RegularExpressions.Regex.IsMatch(leadingChar, matchPattern))
            {
                hrefStr = hrefStr.Substring(1);
            }
            else //if no match, clear out our string
            {
                leadingChar = "";
            }

            //Setup our replacement string with the link
            replaceStr = "<a href=\"{0}\" title=\"{0}\" class=\"EkForceWrap\" onclick=\"window.open(this.href); return false;\">{0}</a>";
            // The same address fills all three {0} slots: href, title and visible text.
            replaceStr = string.Format(replaceStr, hrefStr);

            //Return our string, re-appending the leading space
            return leadingChar + replaceStr;
        }

        /// <summary>
        /// Modifies the string passed in by setting any email addresses to HTML links.
        /// </summary>
        /// <param name="m">Match. Regex match object.</param>
        /// <returns>String. Email address formatted into an HMTL A tag.</returns>
        protected string EmailAddressFormat(System.Text.RegularExpressions.Match m)
        {
            // Same leading-whitespace handling as URLLinkFormat, producing a mailto link instead
            // of one that opens a new window.
            string hrefStr = m.ToString();
            string replaceStr = "";
            string leadingChar = hrefStr.Substring(0, 1); //leading character, will be macro (tab, space, CR, LF) if match started at beginning of URL

            //If we matched the leading space, remove it temporarily
            string matchPattern = "[ \\t\\r\\n]";
            if (System.Text.RegularExpressions.Regex.IsMatch(leadingChar, matchPattern))
            {
                hrefStr = hrefStr.Substring(1);
            }
            else //if no match, clear out our string.
            {
                leadingChar = "";
            }

            //Setup our replacement string with the link
            replaceStr = "<a href=\"mailto:{0}\" title=\"{0}\" class=\"EkForceWrap\">{0}</a>";
            replaceStr = string.Format(replaceStr, hrefStr);

            //Return our string, re-appending the leading space
            return leadingChar + replaceStr;
        }

        /// <summary>
        /// Modifies the string passed in by setting any email addresses and URLs to HTML links.
        /// </summary>
        /// <param name="stringIn">String. A string to modify.</param>
        /// <returns>Returns a modified string.</returns>
        protected string ConvertURLs(string stringIn)
        {
            // Both patterns match only at the start of the text or after a space, tab, CR or LF,
            // so addresses joined to other characters stay plain. The URL pattern needs an ftp,
            // http, https or file scheme, at least two allowed characters, an optional # fragment,
            // and a final character from a narrower set without '.', ',', '=' or '&', so a full
            // stop ending a sentence stays outside the link.
            string urlPattern = "(^|[ \\t\\r\\n])((ftp|http|https|file)://(([A-Za-z0-9$_.+!#*(),;/?:@&~=-])|%[A-Fa-f0-9]{2}){2,}(#([a-zA-Z0-9][a-zA-Z0-9$_.+!#*(),;/?:@&~=%-]*))?(([A-Za-z0-9$_+!#*();/?:~-])|%[A-Fa-f0-9]{2}))";
            string emailPattern = "(^|[ \\t\\r\\n])[A-Za-z0-9!#-'\\*\\+\\-\\/=\\?\\^_`\\{-~]+(\\.[A-Za-z0-9!#-'\\*\\+\\-\\/=\\?\\^_`\\{-~]+)*@[A-Za-z0-9!#-'\\*\\+\\-\\/=\\?\\^_`\\{-~]+(\\.[A-Za-z0-9!#-'\\*\\+\\-\\/=\\?\\^_`\\{-~]+)*";
            //For reference:
            //[A-Za-z0-9!#-'\*\+\-\/=\?\^_`\{-~]+       //Represents the username
            //(\.[A-Za-z0-9!#-'\*\+\-\/=\?\^_`\{-~]+)*  //Optional --> if present represents '.' between username and domain
            //[A-Za-z0-9!#-'\*\+\-\/=\?\^_`\{-~]+       //Represents domain and ending TLD

            Regex regWeb = new Regex(urlPattern, System.Text.RegularExpressions.RegexOptions.IgnoreCase);
            // Both expressions are case-insensitive. They are built on every call, once per
            // message rendered.
            Regex regEmail = new Regex(emailPattern, System.Text.RegularExpressions.RegexOptions.IgnoreCase);

            //Pass only the options to each expression object.
            MatchEvaluator evalWeb = new MatchEvaluator( URLLinkFormat );
            // Evaluators let each match be rewritten by URLLinkFormat or EmailAddressFormat, which
            // keep the captured leading whitespace.
            MatchEvaluator evalEmail = new MatchEvaluator( EmailAddressFormat );

            // Replace all URL matches with HTML A tags
            string ret = regWeb.Replace(stringIn, evalWeb);
            // Replace all email matches with HTML A tags
            ret = regEmail.Replace(ret, evalEmail);

            // URLs are linked first, then e-mail addresses are linked in that output.
            return ret;
        }

        /// <summary>
        /// Returns the html for the passed in image string
        /// </summary>
        /// <param name="path"></param>
        /// <returns></returns>
        protected string GetImage(string path)
        {
            // Builds the avatar image tag used by the markup-template path. The path is inserted
            // as given.
            return "<img border=\"0\" class=\"avatar\" src=\"" + path + "\" />";
        }
        #endregion

        #region Rendering

        /// <summary>
        /// Renders the contents of the control
        /// </summary>
        /// <param name="writer"></param>
        protected override void RenderContents(HtmlTextWriter writer)
        {
            // Whether Text was empty before Fill decides whether it is cleared after writing: text
            // produced by this render is dropped, text set beforehand is kept. Any exception
            // writes ErrorNotice and keeps the details in _Error.
            try
            {
                bool clearText = false;
                if (this.Text.Trim() == string.Empty)
                {
                    clearText = true;
                }
                this.Fill();
                if ((!this.Hide) && (this.Text.Trim().Length > 0))
                {
                    writer.Write(Text);
                }
                if (clearText)
                {
                    ClearText();
                }
                base.RenderContents(writer);
            }
            catch (Exception ex)
            {
                writer.Write(this.ErrorNotice);
                _Error = ex.ToString();
            }
        }

        /// <summary>
        /// Called when the control is filled.
        /// </summary>
        protected override void BuildOutput()
        {
            // Title is set to a single space, not left empty.
            this.Title = " ";
            if (this.DesignTime)
            {
                // The designer shows only a placeholder naming the control and DefaultObjectID; no
                // data is read at design time.
                this.Text = DesignTimeParse(this._controlname + "[ObjectID=" + this.DefaultObjectID + "]");
            }
            else
            {
                // Output is built only while Text is empty, so a callback that needs a new render
                // first clears Text, as RaiseCallbackEvent does when it steps back a page.
                if (this.Text.Trim() == string.Empty)
                {
                    try
                    {
                        // A markup file takes priority over DisplayXslt; the XSLT settings are
                        // then ignored.
                        if (this.MarkupLanguage.Length > 0)
                        {
                            this._IncludeIcons = true;
                            this._DisplayText = new System.Text.StringBuilder();
                            // During a callback RaiseCallbackEvent has already set PostBackData
                            // from the callback arguments; on a normal request it falls back to
                            // the full request parameters.
                            if (this.PostBackData == null)
                            {
                                if (this.RunTime)
                                {
                                    this.PostBackData = System.Web.HttpContext.Current.Request.Params;
                                }
                            }
                            this._markupdata = Jallavik.Cms.Controls.Markup.ReadMarkup(this.MarkupLanguage, "MessageBoard", this.Page, this.PostBackData);

                            string _repeatertext = "";
                            if (this._MessageBoard != null)
                            {
                                if (this._MessageBoard.Length > 0)
                                {
                                    foreach (Jallavik.Cms.MessageBoardData _item in this._MessageBoard)
                                    {
                                        // Avatar normalization: an empty value gets the default
                                        // member image; a value not starting with "/" gets
                                        // SitePath in front when SitePath contains "/"; otherwise
                                        // SitePath is added only if neither the value nor
                                        // "/"+value contains it. For example, with SitePath
                                        // "/site/", "uploads/a.png" becomes "/site/uploads/a.png",
                                        // while "/site/uploads/a.png" is used as is. The result is
                                        // stored back on the entry as an img tag.
                                        if (_item.UserAvatar == string.Empty)
                                        {
                                            _item.UserAvatar = GetImage(Connection.GetApplicationPath() + "images/application/member_default.gif");
                                        }
                                        else
                                        {
                                            if ((Connection.api.SitePath.IndexOf("/")) != -1 && (_item.UserAvatar.Trim().IndexOf("/") != 0))
                                            {
                                                _item.UserAvatar = GetImage(Connection.api.SitePath + _item.UserAvatar);
                                            }
                                            else if (((_item.UserAvatar.Trim().IndexOf(Connection.api.SitePath)) < 0) && ((("/" + _item.UserAvatar).Trim().IndexOf(Connection.api.SitePath)) < 0))
                                            {
                                                _item.UserAvatar = GetImage(Connection.api.SitePath + _item.UserAvatar);
                                            }
                                            else
                                            {
                                                _item.UserAvatar = GetImage(_item.UserAvatar);
                                            }

                                        }
                                        // With a profile page set, both display name and avatar
                                        // become links to SitePath+TemplateUserProfile with the
                                        // user id, for example ".../profile.aspx?id=17".
                                        if (TemplateUserProfile != null && TemplateUserProfile.Length > 0)
                                        {
                                            _item.DisplayName = "<a href=\"" + Connection.api.SitePath + this.TemplateUserProfile + GetProfileParamName(this.TemplateUserProfile) + "=" + _item.UserId + "\" title=\"DisplayName\">" + _item.DisplayName + "</a>";
                                            _item.UserAvatar = "<a href=\"" + Connection.api.SitePath + this.TemplateUserProfile + GetProfileParamName(this.TemplateUserProfile) + "=" + _item.UserId + "\" title=\"Avatar\">" + _item.UserAvatar + "</a>";
                                        }
                                        // The message is HTML-encoded before MessageBodyHtml adds
                                        // its own link and br markup, so tags typed by users show
                                        // as text.
                                        _item.MessageText = HttpUtility.HtmlEncode(_item.MessageText);
                                        string _dateCreated = Jallavik.Cms.Common.EkFunctions.FormatDisplayDate(_item.DateCreated, Jallavik.Cms.CommonApi.Current.RequestInformationRef);
                                        string _dateModified = Jallavik.Cms.Common.EkFunctions.FormatDisplayDate(_item.DateModified, Jallavik.Cms.CommonApi.Current.RequestInformationRef);
                                        // Repeater placeholders: {0} created, {1} modified, {2}
                                        // body, {3} user name, {4} first name, {5} last name, {6}
                                        // display name, {7} avatar, {8} e-mail, {9} delete link,
                                        // {10} approve link or pending label, {11} empty. Visitors
                                        // who are neither the author nor allowed to delete get
                                        // empty {9} and {10}.
                                        if ((_item.UserId != Connection.api.UserId) && (!_item.AllowDelete))
                                        {
                                            this._DisplayText.Append(string.Format(this._markupdata.View[0].Repeater, _dateCreated, _dateModified, MessageBodyHtml(_item.MessageText), _item.UserName, _item.UserFirstName, _item.UserLastname, _item.DisplayName, _item.UserAvatar, _item.UserEmailAddress, "", "", ""));
                                        }
                                        else
                                        {
                                            // An entry the user may approve on a moderated board
                                            // gets delete and approve links. The approve link
                                            // carries the current page so the callback reloads the
                                            // same page.
                                            if (_item.AllowApproval && AllowModeration())
                                            {
                                                this._DisplayText.Append(string.Format(this._markupdata.View[0].Repeater, _dateCreated, _dateModified, MessageBodyHtml(_item.MessageText), _item.UserName, _item.UserFirstName, _item.UserLastname, _item.DisplayName, _item.UserAvatar, _item.UserEmailAddress, "<a title=\"" + Connection.api.EkMsgRef.GetMessage("generic delete message") + "\" href=\"#\" onclick=\"_DeleteMessageEntry" + this.ClientID + "(IAjax.getArguements(),'control=" + this.ClientID + "&amp;__ecmmsgaction" + this.ClientID + "=deletemessage&amp;__ecmid=" + _item.MessageId + "' );return false;\">" + Connection.api.EkMsgRef.GetMessage("generic delete title") + "</a>", "<a title=\"" + Connection.api.EkMsgRef.GetMessage("generic approve title") + "\" class=\"ApproveMessage\" href=\"#\"onclick=\"_ApproveMessageEntry" + this.ClientID + "(IAjax.getArguements(),'control=" + this.ClientID + "&amp;__ecmmsgaction" + this.ClientID + "=approvemessage&amp;__ecmid=" + _item.MessageId + "&__ecmcurrentpage=" + this.pageindex + "' );return false;\">" + Connection.api.EkMsgRef.GetMessage("generic approve title") + "</a>", ""));
                                            }
                                            else if (_item.Status == "P" && AllowModeration())
                                            {
                                                this._DisplayText.Append(string.Format(this._markupdata.View[0].Repeater, _dateCreated, _dateModified, MessageBodyHtml(_item.MessageText), _item.UserName, _item.UserFirstName, _item.UserLastname, _item.DisplayName, _item.UserAvatar, _item.UserEmailAddress, "<a title=\"" + Connection.api.EkMsgRef.GetMessage("generic delete message") + "\" href=\"#\" onclick=\"_DeleteMessageEntry" + this.ClientID + "(IAjax.getArguements(),'control=" + this.ClientID + "&amp;__ecmmsgaction" + this.ClientID + "=deletemessage&amp;__ecmid=" + _item.MessageId + "' );return false;\">" + Connection.api.EkMsgRef.GetMessage("generic delete title") + "</a>", "<span class=\"ekPendingApproval\" title=\"" + Connection.api.EkMsgRef.GetMessage("generic approval pending") + "\">" + Connection.api.EkMsgRef.GetMessage("generic approval pending") + "</span>", ""));
                                            }
                                            else
                                            {
                                                this._DisplayText.Append(string.Format(this._markupdata.View[0].Repeater, _dateCreated, _dateModified, MessageBodyHtml(_item.MessageText), _item.UserName, _item.UserFirstName, _item.UserLastname, _item.DisplayName, _item.UserAvatar, _item.UserEmailAddress, "<a title=\"" + Connection.api.EkMsgRef.GetMessage("generic delete message") + "\" href=\"#\" onclick=\"_DeleteMessageEntry" + this.ClientID + "(IAjax.getArguements(),'control=" + this.ClientID + "&amp;__ecmmsgaction" + this.ClientID + "=deletemessage&amp;__ecmid=" + _item.MessageId + "' );return false;\">" + Connection.api.EkMsgRef.GetMessage("generic delete title") + "</a>", "", ""));
                                            }
                                        }
                                    }
                                }
                            }
                            // The entries are joined and the buffer is reused for the outer
                            // template. Braces in the joined entries are doubled so user text such
                            // as "{0}" is not read as a placeholder when the outer template is
                            // formatted.
                            _repeatertext = this._DisplayText.ToString();
                            this._DisplayText.Length = 0;
                            // The outer template has [$ekrepeat] replaced by the entries and is
                            // formatted with {0}-{10} empty, {11} the add-comment box and {12} the
                            // total count: TotalRecords when _Page exists, otherwise the array
                            // length.
                            this._DisplayText.Append(String.Format(this._markupdata.View[0].OuterHtml.Replace("[$ekrepeat]", _repeatertext.Replace("{", "{{").Replace("}", "}}")), "", "", "", "", "", "", "", "", "", "", "", AddComment(), (this._Page != null ? this._Page.TotalRecords : this._MessageBoard.Length).ToString()));
                            this.Text = this._DisplayText.ToString();
                        }
                        else
                        {

                            // "None" renders nothing. Any other non-empty value except "Builtin"
                            // builds the XML document and transforms it with that XSLT; "Builtin"
                            // loads the workarea profile page and uses GetDefaultDisplayString.
                            if (this.DisplayXslt != "None")
                            {
                                if (DisplayXslt != "" && DisplayXslt.ToLower() != "Builtin".ToLower())
                                {
                                    CreateXml();
                                    Text += GetDisplayString();
                                }
                                else if (DisplayXslt.ToLower() == "Builtin".ToLower())
                                {
                                    this.workareaProfileTemplate = Connection.GetWorkareaProfileTemplate("user");
                                    Text += GetDefaultDisplayString();
                                }
                            }
                        }
                        // The paging block is added only when something was rendered, so an empty
                        // render gets no page controls.
                        if (this.Text.Length > 0 && this.EnablePaging == true)
                        {
                            this.Text = this.Text + "<div class=\"ekMessagePaging\">\r\n";
                            this.Text = this.Text + this.Paging() + "\r\n";

                            // On the general tab the page links reload through _LoadMessageBoard.
                            // On the approve tab they reload the unapproved list through
                            // _LoadApproveTabMessages and repeat the selectall action while
                            // everything is selected, so the selection continues across pages.
                            if (!this.approveTab)
                            {
                                // The two Replace calls remove the surrounding table fragments,
                                // when present, so the links sit directly inside the ekPageControl
                                // div.
                                this.Text = this.Text + "<div class=\"ekPageControl\">\r\n" + this.AddPageLink("", this._Page.TotalPages, this._currentPage, this.ClientID, "_LoadMessageBoard" + this.ClientID, "").Replace("<table><tr><td></td></tr><tr><td>", "").Replace("</td></tr></table>", "") + "\r\n</div>\r\n";
                            }
                            else
                            {
                                if (this.selectAllMessages)
                                {
                                    this.Text = this.Text + "<div class=\"ekPageControl\">\r\n" + this.AddPageLink("", this._Page.TotalPages, this._currentPage, this.ClientID, "_LoadApproveTabMessages" + this.ClientID, "&amp;__ecmmsgaction" + this.ClientID + "=selectallapprovetabmessages").Replace("<table><tr><td></td></tr><tr><td>", "").Replace("</td></tr></table>", "") + "\r\n</div>\r\n";
                                }
                                else
                                {
                                    this.Text = this.Text + "<div class=\"ekPageControl\">\r\n" + this.AddPageLink("", this._Page.TotalPages, this._currentPage, this.ClientID, "_LoadApproveTabMessages" + this.ClientID, "&amp;__ecmmsgaction" + this.ClientID + "=getapprovetabmessages").Replace("<table><tr><td></td></tr><tr><td>", "").Replace("</td></tr></table>", "") + "\r\n</div>\r\n";
                                }
                            }
                            this.Text = this.Text + "</div>\r\n";
                        }
                        // Tokens that templates or XSLT can use: [[ekkey]] becomes ClientID so
                        // template script can call the generated per-instance functions; [[mod]]
                        // receives the negation of Moderate.
                        this.Text = this.Text.Replace("[[ekkey]]", this.ClientID);
                        this.Text = this.Text.Replace("[[ekapppath]]", this._applpath);
                        this.Text = this.Text.Replace("[[ekimgpath]]", this._imgpath);
                        this.Text = this.Text.Replace("[[authreq]]", this._authreq.ToString());
                        this.Text = this.Text.Replace("[[mod]]", (!this._Moderate).ToString());
                    }

                    catch (WsDneException) { } //browsing as an anonymous user, no need to do anything
                    catch (NullReferenceException) { } //ignore - there are a set of APIs that throw this when we cannot connect
                    catch (Exception ex)
                    {
                        // Any other error is kept as text in _Error, which GetCallbackResult puts
                        // before the callback output.
                        this._Error = ex.ToString();
                    }
                }
            }
        }
        #endregion

        #region Xml
        /// <summary>
        /// Overrides the base methods. Returns the text of the control.
        /// </summary>
        /// <returns>String. Control text, used for the XSLT designer.</returns>
        public override string ToString()
        {
            // Returns the rendered text, which the XSLT designer reads.
            return Text;
        }

        /// <summary>
        /// Overwrites the base method. Converts the content result to XML.
        /// </summary>
        protected override void CreateXml()
        {
            // At run time, with no entries loaded yet and no earlier call, Fill runs first so
            // there is data to convert.
            if ((!DesignTime) && (this._MessageBoard == null && this.HasCalledCreateXml == false))
            {
                this.Fill();
            }

                try
                {
                    if (this._MessageBoard != null)
                    {
                        if (_MessageBoard.Length > 0)
                        {
                            // The document is built only while empty, so later reads of XmlDoc
                            // reuse it.
                            if (this._Doc.InnerXml == "")
                            {
                                StringBuilder sb = new StringBuilder();
                                sb.Append("<MessageBoarddata>");
                                foreach (Jallavik.Cms.MessageBoardData _item in this._MessageBoard)
                                {
                                    sb.Append("<entry>");

                                    sb.Append("<allowdelete>" + _item.AllowDelete.ToString() + "</allowdelete>");
                                    sb.Append("<allowapprove>" + _item.AllowApproval.ToString() + "</allowapprove>");
                                    // Dates are converted from UTC to the user's time zone; only
                                    // the message text is HTML-encoded in the XML.
                                    sb.Append("<datecreated>" + Jallavik.Cms.Common.EkFunctions.ConvertDateTimeUtcToClient(_item.DateCreated, Jallavik.Cms.CommonApi.Current.RequestInformationRef.UserTimeZone) + "</datecreated>");
                                    sb.Append("<datemodified>" + Jallavik.Cms.Common.EkFunctions.ConvertDateTimeUtcToClient(_item.DateModified, Jallavik.Cms.CommonApi.Current.RequestInformationRef.UserTimeZone) + "</datemodified>");
                                    sb.Append("<displayname>" + _item.DisplayName + "</displayname>");
                                    sb.Append("<displayusername>" + _item.DisplayUserName + "</displayusername>");
                                    sb.Append("<Id>" + _item.MessageId + "</Id>");
                                    sb.Append("<languageid>" + _item.LanguageId + "</languageid>");
                                    sb.Append("<objectid>" + _item.ObjectId + "</objectid>");
                                    sb.Append("<objecttype>" + _item.ObjectType + "</objecttype>");
                                    sb.Append("<useravatar>" + _item.UserAvatar + "</useravatar>");
                                    sb.Append("<useremailaddress>" + _item.UserEmailAddress + "</useremailaddress>");
                                    sb.Append("<userfirstname>" + _item.UserFirstName + "</userfirstname>");
                                    sb.Append("<userlastname>" + _item.UserLastname + "</userlastname>");
                                    sb.Append("<userid>" + _item.UserId + "</userid>");
                                    sb.Append("<username>" + _item.UserName + "</username>");
                                    sb.Append("<MessageBoardentry>" + HttpUtility.HtmlEncode(_item.MessageText) + "</MessageBoardentry>");
                                    sb.Append("<status>" + _item.Status + "</status>");
                                    // The link elements hold onclick attribute fragments that an
                                    // XSLT can copy into its markup; they call the generated
                                    // per-instance functions with the message id.
                                    sb.Append("<deletelink>onclick=\"_DeleteMessageEntry" + this.ClientID + "(IAjax.getArguements(),'control=" + this.ClientID + "&amp;__ecmmsgaction" + this.ClientID + "=deletemessage&amp;__ecmid=" + _item.MessageId + "' );return false;</deletelink>");
                                    sb.Append("<approvelink>onclick=\"_ApproveMessageEntry" + this.ClientID + "(IAjax.getArguements(),'control=" + this.ClientID + "&amp;__ecmmsgaction" + this.ClientID + "=approvemessage&amp;__ecmid=" + _item.MessageId + "&amp;__ecmcurrentpage=" + this.pageindex + "' );return false;</approvelink>");
                                    // The reply link opens the ClientID_AddReplyPanel inline panel
                                    // in a thickbox after SetReplyMessageId records which message
                                    // is being answered.
                                    sb.Append("<replylink>href=\"#EkTB_inline?height=215&amp;width=400&amp;inlineId=" + this.ClientID + "_AddReplyPanel&amp;modal=true&amp;caption=false\" class=\"ek_thickbox\" onclick=\"SetReplyMessageId(" + _item.MessageId + ");ektb_show(this.title || this.name || null,this.href || this.alt,this.rel || false);return false;\"></replylink>");
                                    sb.Append("<expandreplieslink>onclick=\"_GetReplyMessages" + this.ClientID + "(IAjax.getArguements(),'control=" + this.ClientID + "&amp;__ecmmsgaction" + this.ClientID + "=getreplymessage&amp;__ecmid=" + _item.MessageId + "' );return false;</expandreplieslink>");

                                    // Every entry with replies gets a Replies element, but it is
                                    // filled with the reply list currently loaded for messageId.
                                    if (_item.HasReplies)
                                    {
                                        sb.Append("<Replies>");
                                        if (this._replyMessage != null)
                                        {
                                            foreach (Jallavik.Cms.MessageBoardData _reply in this._replyMessage)
                                            {
                                                sb.Append("<Reply>");
                                                sb.Append("<UserAvatar>" + _reply.UserAvatar + "</UserAvatar>");
                                                sb.Append("<UserDisplayName>" + _reply.DisplayName + "</UserDisplayName>");
                                                sb.Append("<DateCreated>" + Jallavik.Cms.Common.EkFunctions.ConvertDateTimeUtcToClient(_reply.DateCreated, Jallavik.Cms.CommonApi.Current.RequestInformationRef.UserTimeZone) + "</DateCreated>");
                                                sb.Append("<Message>" + HttpUtility.HtmlEncode(_reply.MessageText) + "</Message>");
                                                sb.Append("<Deletelink>onclick=\"_DeleteMessageEntry" + this.ClientID + "(IAjax.getArguements(),'control=" + this.ClientID + "&amp;__ecmmsgaction" + this.ClientID + "=deletemessage&amp;__ecmid=" + _reply.MessageId + "' );return false;</Deletelink>");
                                                sb.Append("<Approvelink>onclick=\"_ApproveMessageEntry" + this.ClientID + "(IAjax.getArguements(),'control=" + this.ClientID + "&amp;__ecmmsgaction" + this.ClientID + "=approvemessage&amp;__ecmid=" + _reply.MessageId + "&amp;__ecmcurrentpage=" + this.pageindex + "' );return false;</Approvelink>");
                                                sb.Append("</Reply>");
                                            }
                                        }
                                        sb.Append("</Replies>");
                                    }
                                    sb.Append("</entry>");
                                }
                                sb.Append("</MessageBoarddata>");
                                // Assigning InnerXml parses the string; a parse error is caught
                                // below and its message stored in _Error.
                                this._Doc.InnerXml = sb.ToString();
                            }
                        }
                    }

                }
                catch (Exception ex)
                {
                    this._Error = ex.Message;
                }

            // Set even when nothing was built, so Fill is triggered by CreateXml at most once.
            this.HasCalledCreateXml = true;
            return;
        }

        /// <summary>
        /// Overwrites the base method. Converts the content result to XML.
        /// </summary>
        public override System.Xml.XmlDocument XmlDoc
        {
            get
            {
                if (DesignTime)
                {
                    // At design time a document with no content gets the empty.xml file from the
                    // application path, so the XSLT designer always has a document.
                    if (this._Doc.InnerXml.Trim().Length == 0)
                    {
                        this._Doc.Load(Connection.GetApplicationPath() + @"/empty.xml");
                    }
                }
                else
                {
                    // At run time the document is built on demand, calling Fill first if needed.
                    CreateXml();
                }
                return this._Doc;
            }
            set
            {
                // Assigning a document marks the control dirty so the next Fill renders again.
                SetDirty();
                this._Doc = value;
            }
        }
        #endregion

        #region private functions
        /// <summary>
        /// AddTabs
        /// </summary>
        /// <param name="mode"></param>
        /// <returns></returns>
        private String AddTabs(String mode)
        {
            // Two tabs, general and approve. The active general tab only switches views on the
            // client with ShowApprove. When the approve tab is active, the general tab reloads
            // page 1 through a callback. The inactive approve tab requests getapprovetabmessages
            // with __ecmfirstapprove=true, which makes RaiseCallbackEvent start at page 1.
            StringBuilder sb = new StringBuilder();
            sb.AppendLine("<ul class=\"EkMessageBoardtabs\">");
            //Generic Comments Tab
            if (approveTab)
            {
                sb.AppendLine("<li id=\"dvGeneralTab" + this.ClientID + "\" ><a href=\"#\" title=\"" + mode + "\"  onclick=\"_LoadMessageBoard" + this.ClientID + "(IAjax.getArguements(),'control=" + this.ClientID + "&amp;__ecmcurrentpage=1');return false;\">" + mode + "</a></li>");
            }
            else
            {
                sb.AppendLine("<li id=\"dvGeneralTab" + this.ClientID + "\" class=\"active\"><a href=\"#\" title=\"" + mode + "\" class=\"active\" onclick=\"return Jallavik.MessageBoard.ShowApprove('" + this.ClientID + "','unapprove');\">" + mode + "</a></li>");
            }

            //Approve Comments Tab
            if (approveTab)
            {
                sb.AppendLine("<li id=\"dvApproveTab" + this.ClientID + "\" class=\"active\"><a href=\"#\" class=\"active\" title=\"" + Connection.api.EkMsgRef.GetMessage("generic approve title") + "\" onclick=\"return Jallavik.MessageBoard.ShowApprove('" + this.ClientID + "','approve');\">" + Connection.api.EkMsgRef.GetMessage("generic approve title") + "</a></li>");
            }
            else
            {
                sb.AppendLine("<li id=\"dvApproveTab" + this.ClientID + "\"><a href=\"#\" title=\"" + Connection.api.EkMsgRef.GetMessage("generic approve title") + "\" onclick=\"_LoadApproveTabMessages" + this.ClientID + "(IAjax.getArguements(),'control=" + this.ClientID + "&amp;__ecmmsgaction" + this.ClientID + "=getapprovetabmessages&amp;__ecmfirstapprove=true' );Jallavik.MessageBoard.ShowApprove('" + this.ClientID + "','approve');return false;\">" + Connection.api.EkMsgRef.GetMessage("generic approve title") + "</a></li>");
            }
            sb.AppendLine("</ul>");
            return sb.ToString();
        }
        /// <summary>
        /// GetDefaultDisplayString
        /// </summary>
        /// <returns></returns>
        private string GetDefaultDisplayString()
        {
            StringBuilder _buffer = new StringBuilder();
            string title = string.Empty;
            _buffer.AppendLine("");
            // Tabs appear only on moderated boards and only for users the API reports as admins of
            // this board.
            if (this.AllowModeration() && Connection.IsUserMessageBoardAdmin(this.ObjectID, this.ObjectType, Connection.api.UserId))
            {
                _buffer.AppendLine("<div class=\"EkMessageBoardTabs\">");
                if (this.ObjectType == Jallavik.Cms.Common.EkEnumeration.MessageBoardObjectType.User)
                {
                    title = Connection.api.EkMsgRef.GetMessage("generic user");
                    _buffer.AppendLine(this.AddTabs(title));
                }
                else
                {
                    if (this.ObjectType == Jallavik.Cms.Common.EkEnumeration.MessageBoardObjectType.CommunityGroup)
                    {
                        title = Connection.api.EkMsgRef.GetMessage("lbl group");
                        _buffer.AppendLine(this.AddTabs(title));
                    }
                    else
                    {
                        title = Connection.api.EkMsgRef.GetMessage("lbl content");
                        _buffer.AppendLine(this.AddTabs(title));
                    }
                }

                _buffer.AppendLine("</div>");
            }
            _buffer.Append("<div class=\"ContributionForm\">");
            _buffer.AppendLine();
            // Top placement puts the add-comment box before the count and the list; Bottom is
            // handled after the list.
            if (this.CommentBoxLocation == Jallavik.Cms.Common.EkEnumeration.MessageBoardCommentBoxLocation.Top)
            {
                _buffer.AppendLine(this.AddComment());
            }
            if (!this.approveTab)
            {
                // The count header needs _Page, which exists whenever paging is on because ReadAll
                // then never uses the cache.
                if (this.EnablePaging)
                {
                    _buffer.AppendLine("<h4>");
                    _buffer.AppendLine(this._Page.TotalRecords + " " + Connection.api.EkMsgRef.GetMessage("comments label"));
                    _buffer.AppendLine("</h4>");
                    _buffer.AppendLine();
                }
            }
            if (this._MessageBoard.Length > 0)
            {
                if (this.approveTab)
                {
                    // Select All sends selectapprovetabmessages and Select None sends
                    // deselectapprovetabmessages; both reload the unapproved list with the new
                    // check state.
                    _buffer.AppendLine("<div class=\"ekMessageBoardSelectOptions\">");
                    _buffer.AppendLine("<span class=\"selectText\">" + Connection.api.EkMsgRef.GetMessage("generic select") + "</span>");
                    _buffer.AppendLine("<span class=\"selectColon\">:</span>");
                    _buffer.AppendLine("<a href=\"#\" title=\"" + Connection.api.EkMsgRef.GetMessage("generic all") + "\" onclick=\"_SelectApproveTabMessages" + this.ClientID + "(IAjax.getArguements(),'control=" + this.ClientID + "&amp;__ecmmsgaction" + this.ClientID + "=selectapprovetabmessages&amp;approveTab" + this.ClientID + "=" + this.approveTab.ToString() + "' );return false;\" >" + Connection.api.EkMsgRef.GetMessage("generic all") + "</a> <span class=\"comma\">,</span>");

                    _buffer.AppendLine("<a href =\"#\" title=\"" + Connection.api.EkMsgRef.GetMessage("lbl sync none") + "\" onclick=\"_SelectApproveTabMessages" + this.ClientID + "(IAjax.getArguements(),'control=" + this.ClientID + "&amp;__ecmmsgaction" + this.ClientID + "=deselectapprovetabmessages&amp;approveTab" + this.ClientID + "=" + this.approveTab.ToString() + "' );return false;\" >" + Connection.api.EkMsgRef.GetMessage("lbl sync none") + "</a>");
                    _buffer.AppendLine("</div>");
                    // After all entries on one of several pages are selected, a link offers to
                    // select every unapproved message on all pages; that link sends
                    // selectallapprovetabmessages.
                    if (this.selectApproveMessages && this.EnablePaging && this._Page.TotalPages != 1)
                    {
                        _buffer.AppendLine("<div class=\"ekMessageBoardSelectAllLink\">");
                        _buffer.AppendLine(Connection.api.EkMsgRef.GetMessage("txt all the posts have been selected for this page") + " <a href=\"#\" title=\"Select all the posts\" onclick=\"_LoadApproveTabMessages" + this.ClientID + "(IAjax.getArguements(),'control=" + this.ClientID + "&amp;__ecmmsgaction" + this.ClientID + "=selectallapprovetabmessages&amp;approveTab" + this.ClientID + "=" + this.approveTab.ToString() + "' );return false;\" >" + Connection.api.EkMsgRef.GetMessage("generic select all msg") + " " + this._Page.TotalRecords + " " + Connection.api.EkMsgRef.GetMessage("lbl messages") + "</a>");
                        _buffer.AppendLine("</div>");
                    }
                    else if (this.selectAllMessages)
                    {
                        _buffer.AppendLine("<div class=\"ekMessageBoardSelectAllLink\">");
                        _buffer.AppendLine(Connection.api.EkMsgRef.GetMessage("txt all  posts have been selected"));
                        _buffer.AppendLine("</div>");
                    }
                }
                _buffer.AppendLine("<div id=\"EkMessageBoardList" + this.ClientID + "\">");

                _buffer.AppendLine("<ul>");
                _buffer.AppendLine();
                foreach (Jallavik.Cms.MessageBoardData _item in this._MessageBoard)
                {
                    if (_item != null)
                    {
                        // CSS classes mark entries: ekApprove when the user can approve it on a
                        // moderated board, ekPending when it is pending ("P") but cannot be
                        // approved by this user.
                        _buffer.Append("<li class=\"ekMessagePost");
                        if (_item.AllowApproval && AllowModeration())
                        {
                            _buffer.Append(" ekApprove");
                        }
                        if (!_item.AllowApproval && _item.Status == "P" && AllowModeration())
                        {
                            _buffer.Append(" ekPending");
                        }
                        _buffer.Append("\">");
                        _buffer.AppendLine();
                        // Named anchor targeted by the reply-count links (href
                        // "#MessageBoardPost_" plus the id), so the page scrolls back to the
                        // entry.
                        _buffer.AppendLine("<a id=\"MessageBoardPost_" + _item.MessageId + "\" ></a>");
                        _buffer.AppendLine();
                        _buffer.AppendLine("<div class=\"chkApproveMessagePost\">");
                        // Checkboxes appear only on the approve tab. Their ids,
                        // ClientID_chkApproveMsg plus the message id, are what _ApproveMessages
                        // collects; they start checked after Select All on this page or across all
                        // pages.
                        if (approveTab == true)
                        {
                            if (selectApproveMessages == true || selectAllMessages == true)
                            {
                                _buffer.AppendLine("<input type=\"checkbox\" name=\"" + this.ClientID + "_chkApproveMsg" + _item.MessageId + "\" id=\"" + this.ClientID + "_chkApproveMsg" + _item.MessageId + "\" checked/>");
                            }
                            else
                            {
                                _buffer.AppendLine("<input type=\"checkbox\" name=\"" + this.ClientID + "_chkApproveMsg" + _item.MessageId + "\" id=\"" + this.ClientID + "_chkApproveMsg" + _item.MessageId + "\" />");
                            }
                        }
                        _buffer.AppendLine("</div>");
                        // AddMessage leaves its commands list and message div open, so the reply
                        // item below can join the same command list. The list is closed at the
                        // next ul end tag and the div further down.
                        _buffer.AppendLine(this.AddMessage(_item, null));
                        // The reply link is shown only for entries that are not pending and only
                        // to signed-in users; user id 0 is treated as anonymous here and in
                        // savemessage. It passes the CommentForReply value that AddMessage just
                        // set for this entry.
                        if ((_item.Status != "P") && (Connection.api.UserId != 0))
                        {
                            _buffer.AppendLine("<li class=\"ekReplyMessage\"><a title=\"" + Connection.api.EkMsgRef.GetMessage("lbl reply") + "\" href=\"#\"  onclick=\"return Jallavik.MessageBoard.SetReply('" + this.ClientID + "'," + _item.MessageId + ",'" + this.CommentForReply + "');\">" + Connection.api.EkMsgRef.GetMessage("lbl reply") + "</a></li>");
                        }
                        _buffer.AppendLine("</ul>");

                        // The entry whose replies are loaded gets a close link; any other entry
                        // gets an open link, with its own class when replies are pending approval.
                        if (_item.HasReplies)
                        {
                            if (_item.MessageId == messageId && this._replyMessage != null)
                            {
                                _buffer.AppendLine("<a class=\"ekMsgBoardCloseReplies\" href=\"#\" alt=\"" + Connection.api.EkMsgRef.GetMessage("lbl replies") + "\" onclick=\"_CloseReplyMessages" + this.ClientID + "(IAjax.getArguements(),'control=" + this.ClientID + "&amp;__ecmmsgaction" + this.ClientID + "=closereplymessage&amp;__ecmid=" + _item.MessageId + "' );return false;\">" + Connection.api.EkMsgRef.GetMessage("lbl replies") + "(" + _item.ReplyCount + ")</a>");
                            }
                            else
                            {
                                if (_item.HasPendingReplies)
                                {
                                    _buffer.AppendLine("<a class=\"ekMsgBoardOpenPendingReplies\" href=\"#MessageBoardPost_" + _item.MessageId + "\" alt=\"" + Connection.api.EkMsgRef.GetMessage("lbl replies") + "\" onclick=\"_GetReplyMessages" + this.ClientID + "(IAjax.getArguements(),'control=" + this.ClientID + "&amp;__ecmmsgaction" + this.ClientID + "=getreplymessage&amp;__ecmid=" + _item.MessageId + "' );return false;\">" + Connection.api.EkMsgRef.GetMessage("lbl replies") + "(" + _item.ReplyCount + ")</a>");
                                }
                                else
                                {
                                    _buffer.AppendLine("<a class=\"ekMsgBoardOpenReplies\" href=\"#MessageBoardPost_" + _item.MessageId + "\" alt=\"" + Connection.api.EkMsgRef.GetMessage("lbl replies") + "\" onclick=\"_GetReplyMessages" + this.ClientID + "(IAjax.getArguements(),'control=" + this.ClientID + "&amp;__ecmmsgaction" + this.ClientID + "=getreplymessage&amp;__ecmid=" + _item.MessageId + "' );return false;\">" + Connection.api.EkMsgRef.GetMessage("lbl replies") + "(" + _item.ReplyCount + ")</a>");
                                }

                                // A reply notice appears only under the entry in messageId when
                                // its replies are not loaded, which is the state after a
                                // replymessage callback.
                                if (replySuccess == true && _item.MessageId == messageId)
                                {
                                    _buffer.AppendLine("<div class=\"ekReplySuccess\">" + Connection.api.EkMsgRef.GetMessage("msg reply success") + "</div>");

                                }
                                else if (replySuccess == false && _item.MessageId == messageId)
                                {
                                    _buffer.AppendLine("<div class=\"ekReplySuccess\">" + Connection.api.EkMsgRef.GetMessage("msg reply moderate") + "</div>");
                                }
                            }

                            // The replies list is always opened for entries with replies, but
                            // filled only for the entry in messageId, so other entries get an
                            // empty list the client script can clear or fill.
                            _buffer.AppendLine("<ul class=\"ekMsgBoardReplyText\">");
                            if (_replyMessage != null)
                            {
                                foreach (Jallavik.Cms.MessageBoardData _reply in _replyMessage)
                                {
                                    if (_reply != null && _item.MessageId == messageId)
                                    {
                                        _buffer.Append("<li class=\"ekMsgBoardReplies");
                                        if (_reply.AllowApproval && AllowModeration())
                                        {
                                            _buffer.Append(" ekApprove");
                                        }
                                        if (!_reply.AllowApproval && _reply.Status == "P" && AllowModeration())
                                        {
                                            _buffer.Append(" ekPending");
                                        }
                                        _buffer.Append("\">");
                                        _buffer.AppendLine();
                                        _buffer.AppendLine(this.AddMessage(_reply, _item));
                                        _buffer.AppendLine();
                                        // Closes the commands list that AddMessage left open for
                                        // the reply, then the reply's list item.
                                        _buffer.AppendLine("</ul>");
                                        _buffer.AppendLine("</li>");
                                    }
                                }
                            }
                            _buffer.AppendLine("</ul>");
                        }
                        
                        // Closes the message div that AddMessage opened for this entry.
                        _buffer.AppendLine("</div>");
                        _buffer.AppendLine("</li>");
                        _buffer.AppendLine();
                    }
                }

                _buffer.AppendLine("</ul>");
                _buffer.AppendLine("</div>");

                // The Approve button passes whether everything across pages was selected.
                // RaiseCallbackEvent then approves all of the board's messages instead of only the
                // checked ids.
                if (this.approveTab == true)
                {
                    _buffer.AppendLine("<div class=\"ekMessageBoardApproveBtn\">");
                    _buffer.AppendLine("<input type=\"button\" id=\"approveBtn" + this.ClientID + "\" value=\"" + Connection.api.EkMsgRef.GetMessage("btn approve") + "\" onclick=\"_ApproveMessages" + this.ClientID + "(IAjax.getArguements(),'control=" + this.ClientID + "&amp;__ecmmsgaction" + this.ClientID + "=approveselectedmessages&amp;_selectallmessages" + this.ClientID + "=" + this.selectAllMessages + "');return false;\">");
                    _buffer.AppendLine("</div>");
                }
            }
            else
            {
                // An empty approve tab shows a notice; an empty general tab shows only the comment
                // box.
                if (this.approveTab == true)
                    _buffer.AppendLine("<div class=\"EkMessageBoardNoApproveMsgs\">" + Connection.api.EkMsgRef.GetMessage("generic no messages to be approved") + "</div>");
            }

            // Bottom placement; Top was handled before the list.
            if (this.CommentBoxLocation == Jallavik.Cms.Common.EkEnumeration.MessageBoardCommentBoxLocation.Bottom)
            {
                _buffer.AppendLine(this.AddComment());
            }

            _buffer.AppendLine("</div>");
            _buffer.AppendLine();
            return _buffer.ToString();
        }

        /// <summary>
        /// AddMessage
        /// </summary>
        /// <param name="item"></param>
        /// <returns></returns>
        private string AddMessage(Jallavik.Cms.MessageBoardData item, Jallavik.Cms.MessageBoardData parentitem)
        {
            // Link target order for both avatar and name: TemplateUserProfile, then the user's URL
            // alias, then the workarea profile page, else no link. GetUserAlias is called twice
            // when reached, and each call reads the alias settings again.
            StringBuilder _buffer = new StringBuilder();
            _buffer.AppendLine("<div class=\"avatar\">");
            _buffer.AppendLine();
            if (item.UserAvatar == string.Empty)
            {
                this.avatarPath = Connection.GetApplicationPath() + "images/application/member_default.gif";
            }
            else
            {
                this.avatarPath = item.UserAvatar;
            }
            if (TemplateUserProfile != null && TemplateUserProfile.Length > 0)
            {
                _buffer.AppendLine("<a href=\"" + Connection.api.SitePath + TemplateUserProfile + GetProfileParamName(this.TemplateUserProfile) + "=" + item.UserId + "\" title=\"Avatar\"><img alt=\"avatar\" class=\"avatar\" src=\"" + avatarPath + "\" /></a>");
            }
            else if (GetUserAlias(item.UserId) != string.Empty)
            {
                string useralias = GetUserAlias(item.UserId);
                _buffer.Append("<a href=\"" + Connection.api.SitePath + useralias + "\" title=\"" + Connection.api.EkMsgRef.GetMessage("lbl avatar") + "\"><img alt=\"" + Connection.api.EkMsgRef.GetMessage("lbl avatar") + "\" class=\"avatar\" src=\"" + avatarPath + "\" /></a>");
            }
            else if (workareaProfileTemplate != string.Empty)
            {
                _buffer.Append("<a href=\"" + Connection.api.SitePath + workareaProfileTemplate + GetProfileParamName(this.workareaProfileTemplate) + "=" + item.UserId + "\" title=\"" + Connection.api.EkMsgRef.GetMessage("lbl avatar") + "\"><img alt=\"" + Connection.api.EkMsgRef.GetMessage("lbl avatar") + "\" class=\"avatar\" src=\"" + avatarPath + "\" /></a>");
            }
            else
            {
                _buffer.AppendLine("<img alt=\"avatar\" class=\"avatar\" src=\"" + avatarPath + "\" />");
            }
            _buffer.AppendLine();
            _buffer.AppendLine("</div>");
            _buffer.AppendLine();
            _buffer.AppendLine("<div class=\"message\">");
            _buffer.AppendLine();
            _buffer.AppendLine("<div class=\"metaData\">");
            _buffer.AppendLine();
            // Name fallback: display name, else user name, else first and last name joined by a
            // space. The result is HTML-encoded before it is written.
            if (item.DisplayName == string.Empty)
            {
                if (item.UserName == string.Empty)
                {
                    this.username = item.UserFirstName + " " + item.UserLastname;
                }
                else
                {
                    this.username = item.UserName;
                }
            }
            else
            {
                this.username = item.DisplayName;
            }
            this.username = HttpUtility.HtmlEncode(this.username);
            _buffer.AppendLine("<span class=\"username\">");
            if (TemplateUserProfile != null && TemplateUserProfile.Length > 0)
            {
                _buffer.AppendLine("<a href=\"" + Connection.api.SitePath + TemplateUserProfile + GetProfileParamName(this.TemplateUserProfile) + "=" + item.UserId + "\">" + this.username + "</a>");
            }
            else if (GetUserAlias(item.UserId) != string.Empty)
            {
                string useralias = GetUserAlias(item.UserId);
                _buffer.Append("<a href=\"" + Connection.api.SitePath + useralias + "\">" + this.username + "</a>");
            }
            else if (workareaProfileTemplate != string.Empty)
            {
                _buffer.Append("<a href=\"" + Connection.api.SitePath + workareaProfileTemplate + GetProfileParamName(this.workareaProfileTemplate) + "=" + item.UserId + "\">" + this.username + "</a>");
            }
            else
            {
                _buffer.AppendLine(this.username);
            }
            _buffer.AppendLine("</span>");
            _buffer.AppendLine();
            _buffer.AppendLine("<span class=\"time\">");
            _buffer.Append(Jallavik.Cms.Common.EkFunctions.ConvertDateTimeUtcToClient(item.DateCreated, Jallavik.Cms.CommonApi.Current.RequestInformationRef.UserTimeZone));
            _buffer.AppendLine("</span>");
            _buffer.AppendLine();
            _buffer.AppendLine("</div>");
            _buffer.AppendLine();
            _buffer.AppendLine("<p class=\"body\">");
            //Assign Comment for Reply functionality(for replacing \n\r and below for converting url's to links) 
            //and escaping the comment for use in script

            this.CommentForReply = HttpUtility.HtmlEncode(item.MessageText).Replace("\n", "<br />").Replace("\r", "");
            this.CommentForReply = Jallavik.Cms.API.JS.EscapeAndEncode(this.CommentForReply);

            // The body is HTML-encoded here because AddMessage receives the raw API text, then
            // gets links, line breaks and optional truncation from MessageBodyHtml.
            _buffer.AppendLine(MessageBodyHtml(HttpUtility.HtmlEncode(item.MessageText)));
            _buffer.AppendLine("</p>");
            _buffer.AppendLine("<ul class=\"commands\">");

            // Delete is offered to the author and to anyone the API marks AllowDelete. For a reply
            // the link adds __parentmessageid, so the callback deletes it as a Reply and reloads
            // that parent's replies.
            if (item.UserId == Connection.api.UserId || item.AllowDelete == true)
            {
                if (parentitem != null)
                {
                    _buffer.AppendLine("<li class=\"ekDeleteMessage\"><a title=\"" + Connection.api.EkMsgRef.GetMessage("generic delete message") + "\" href=\"#\" onclick=\"_DeleteMessageEntry" + this.ClientID + "(IAjax.getArguements(),'control=" + this.ClientID + "&amp;__ecmmsgaction" + this.ClientID + "=deletemessage&amp;approveTab" + this.ClientID + "=" + this.approveTab.ToString() + "&amp;__ecmid=" + item.MessageId + "&amp;__parentmessageid=" + parentitem.MessageId + "' );return false;\">" + Connection.api.EkMsgRef.GetMessage("generic delete title") + "</a></li>");
                }
                else
                {
                    _buffer.AppendLine("<li class=\"ekDeleteMessage\"><a title=\"" + Connection.api.EkMsgRef.GetMessage("generic delete message") + "\" href=\"#\" onclick=\"_DeleteMessageEntry" + this.ClientID + "(IAjax.getArguements(),'control=" + this.ClientID + "&amp;__ecmmsgaction" + this.ClientID + "=deletemessage&amp;approveTab" + this.ClientID + "=" + this.approveTab.ToString() + "&amp;__ecmid=" + item.MessageId + "' );return false;\">" + Connection.api.EkMsgRef.GetMessage("generic delete title") + "</a></li>");
                }
            }

            // The approve link carries the current page and, for replies, the parent id, mirroring
            // the delete link.
            if (item.AllowApproval && AllowModeration())
            {
                if (parentitem != null)
                {
                    _buffer.AppendLine("<li class=\"ekApproveMessage\"><a title=\"" + Connection.api.EkMsgRef.GetMessage("generic approve title") + "\" href=\"#\" onclick=\"_ApproveMessageEntry" + this.ClientID + "(IAjax.getArguements(),'control=" + this.ClientID + "&amp;__ecmmsgaction" + this.ClientID + "=approvemessage&amp;approveTab" + this.ClientID + "=" + this.approveTab.ToString() + "&amp;__ecmid=" + item.MessageId + "&amp;__ecmcurrentpage=" + this.pageindex + "&amp;__parentmessageid=" + parentitem.MessageId + "' );return false;\">" + Connection.api.EkMsgRef.GetMessage("generic approve title") + "</a></li>");
                }
                else
                {
                    _buffer.AppendLine("<li class=\"ekApproveMessage\"><a title=\"" + Connection.api.EkMsgRef.GetMessage("generic approve title") + "\" href=\"#\" onclick=\"_ApproveMessageEntry" + this.ClientID + "(IAjax.getArguements(),'control=" + this.ClientID + "&amp;__ecmmsgaction" + this.ClientID + "=approvemessage&amp;approveTab" + this.ClientID + "=" + this.approveTab.ToString() + "&amp;__ecmid=" + item.MessageId + "&amp;__ecmcurrentpage=" + this.pageindex + "' );return false;\">" + Connection.api.EkMsgRef.GetMessage("generic approve title") + "</a></li>");
                }
            }
            // A pending entry this user cannot approve gets a pending label instead of an approve
            // link.
            if (!item.AllowApproval && item.Status == "P" && AllowModeration())
            {
                _buffer.AppendLine("<li class=\"ekPendingApproval\"><span  title=\"" + Connection.api.EkMsgRef.GetMessage("generic approval pending") + "\">" + Connection.api.EkMsgRef.GetMessage("generic approval pending") + "</span></li>");
            }
           
            return _buffer.ToString();
        }

        /// <summary>
        /// AddComment
        /// </summary>
        /// <returns></returns>
        private String AddComment()
        {
            // On the approve tab the comment box is rendered but hidden with display:none, so the
            // client can show it again without a callback.
            StringBuilder _buffer = new StringBuilder();
            if (approveTab)
            {
                _buffer.AppendLine("<div id=\"EkMessageBoardInput" + this.ClientID + "\" style=\"display: none;\" class=\"AddComment\">");
            }
            else
            {
                _buffer.AppendLine("<div id=\"EkMessageBoardInput" + this.ClientID + "\" class=\"AddComment\">");
            }
            _buffer.AppendLine();
            _buffer.AppendLine("<h4>" + Connection.api.EkMsgRef.GetMessage("btn comment add") + "</h4>");
            _buffer.AppendLine();
            _buffer.AppendLine("<p>");
            _buffer.AppendLine();
            _buffer.AppendLine("<textarea id=\"ContributionText" + this.ClientID + "\"  name=\"ContributionText" + this.ClientID + "\" class=\"ContributionText\" rows=\"0\" cols=\"0\"></textarea>");
            _buffer.AppendLine();
            _buffer.AppendLine("</p>");
            _buffer.AppendLine();
            _buffer.AppendLine("<h6>" + Connection.api.EkMsgRef.GetMessage("generic max character") + "</h6>");
            _buffer.AppendLine();
            // The button id AddCommentBtn is fixed, not per instance, and _CommentValidate
            // disables the element with that id while the save callback runs.
            _buffer.AppendLine("<input type=\"button\" id=\"AddCommentBtn\" value=\"" + Connection.api.EkMsgRef.GetMessage("btn comment add") + "\" onclick= \" _CommentValidate" + this.ClientID + "('" + this.ClientID + "','control=" + this.ClientID + "&amp;__ecmmsgaction" + this.ClientID + "=savemessage');return false;\" />");
            _buffer.AppendLine();
            _buffer.AppendLine("</div>");
            _buffer.AppendLine();
            return _buffer.ToString();
        }

        /// <summary>
        /// Paging
        /// </summary>
        /// <returns></returns>
        private String Paging()
        {
            // Normalizes values for display: a page of 0 (as when __ecmcurrentpage is missing in a
            // callback) shows as 1, and 0 total pages becomes 1, so an empty board reads "Page 1
            // of 1". TotalPages is changed on _Page itself, which AddPageLink reads afterwards.
            StringBuilder _buffer = new StringBuilder();
            if (this._currentPage == 0)
            {
                this._currentPage = 1;
            }
            if (this._Page.TotalPages == 0)
            {
                this._Page.TotalPages = 1;
            }
            _buffer.AppendLine("<h4>" + Connection.api.EkMsgRef.GetMessage("page lbl") + "&nbsp;" + this._currentPage + "&nbsp;" + Connection.api.EkMsgRef.GetMessage("lbl of") + "&nbsp;" + this._Page.TotalPages.ToString() + "</h4>");

            return _buffer.ToString();
        }

        /// <summary>
        /// Returns the querystring for profile param on user avatar url
        /// </summary>
        /// <param name="profileUrl"></param>
        /// <returns></returns>
        private string GetProfileParamName(string profileUrl)
        {
            // Picks the separator from the URL. For example, "profile.aspx" gives "?id" and
            // "profile.aspx?tab=1" gives "&id"; callers then append "=" and the user id.
            string returnValue = string.Empty;
            if (profileUrl.Contains("?"))
            {
                returnValue = "&" + this.ProfileParamName;
            }
            else
            {
                returnValue = "?" + this.ProfileParamName;
            }

            return returnValue;
        }

        /// <summary>
        /// At design time the default text is returned without consulting the resource lookup.
        /// </summary>
        private string GetMsg(string resourcestring, string dfltstring)
        {
            if (DesignTime)
            {
                return dfltstring;
            }
            return (Connection.api.EkMsgRef.GetMessage(resourcestring));

        }
        /// <summary>
        /// Content boards use only the Moderate property. User and group boards moderate when the
        /// server reports the board as moderated, and otherwise fall back to Moderate.
        /// </summary>
        private bool AllowModeration()
        {
            if (ObjectType != EkEnumeration.MessageBoardObjectType.Content)
            {
                //community groups and users should allow users with edit messageboard permission to moderate messages
                if (Connection.IsMsgBoardModerated(ObjectID, ObjectType))
                {
                    return true;
                }
                return Moderate; 
            }
            else
            {
                return Moderate;
            }
        }
        /// <summary>
        /// SetPageIndex
        /// </summary>
        /// <param name="pageindex"></param>
        /// <returns></returns>
        private string SetPageIndex(int pageIndex)
        {
            // The value written is the pageindex field, which RaiseCallbackEvent has already set
            // to the page being shown.
            return "<input type=\"hidden\" id=\"" + this.ClientID + "_pageindex\" value=\"" + this.pageindex + "\" />";
        }

        /// <summary>
        /// Get user alias
        /// </summary>
        /// <param name="userId"></param>
        /// <returns></returns>
        private string GetUserAlias(long userId)
        {
            // Returns an empty string unless both URL aliasing and user aliasing are enabled and
            // an alias with text exists for the user; the caller treats empty as "no alias".
            string aliasName = "";

            Jallavik.Cms.Settings.UrlAliasing.DataObjects.AliasSettings settings = (new AliasSettingsManager()).Get();

            if ((settings.IsAliasingEnabled == true) && (settings.IsUserAliasingEnabled))
            {
                Jallavik.Cms.Settings.UrlAliasing.DataObjects.AliasData data = (new AliasManager()).GetAlias(userId, 0, EkEnumeration.TargetType.User);
                if ((data != null) && (!String.IsNullOrEmpty(data.Alias)))
                {
                    aliasName = data.Alias;
                }
            }

            return aliasName;
        }
        #endregion
        #endregion

        #region public functions
        #region Public

        /// <summary>
        /// Gets the result string of a callback.
        /// </summary>
        /// <returns></returns>
        public string GetCallbackResult()
        {
            // The error text is put first and is not encoded, unlike the rendered text in
            // _callbackresult.
            return this._Error + this._callbackresult;
        }

        /// <summary>
        /// GetUnApprovedList
        /// </summary>
        public void GetUnApprovedList()
        {
            // Loads one page of unapproved entries into _MessageBoard before Fill runs. ReadAll
            // sees a non-null list and keeps it instead of fetching all entries.
            this._Page = new Jallavik.Cms.PagingInfo(this.MaxResults);
            this._Page.CurrentPage = this.pageindex;
            this._MessageBoard = Connection.GetUnApprovedList(this.ObjectID, this.ObjectType, this._Page, Connection.UserID());
        }
        /// <summary>
        /// Executes the callback.
        /// </summary>
        /// <param name="eventArgs"></param>
        public void RaiseCallbackEvent(string eventArgs)
        {
            // Sequence: parse the arguments, clean the message text, build a MessageBoardData,
            // read page and tab state, check for spam, run the requested action, Fill, step back a
            // page if the current one is now empty, and encode the result.
            this._callbackresult = "";
            PostBackData = new NameValueCollection();
            PostBackData = System.Web.HttpUtility.ParseQueryString(eventArgs);

            // A reply text field, when present, takes priority over the main comment text field.
            string _msgText = PostBackData["ContributionText" + this.ClientID];

            if (PostBackData["ReplyContributionText" + this.ClientID] != null)
            {
                _msgText = PostBackData["ReplyContributionText" + this.ClientID];
            }

            // Runs of spaces collapse to one, the text is trimmed, and a space after a newline is
            // dropped. For example, "a   b\n  c" becomes "a b\n c" and then "a b\nc".
            Regex _r = new Regex(@"\x20+");
            _msgText = _r.Replace(_msgText, " ").Trim();
            _msgText = _msgText.Replace("\n ", "\n");

            // Blank lines are collapsed according to the browser type: for Firefox, repeated \n
            // become one; otherwise repeated \r\n become one, so "a\r\n\r\nb" becomes "a\r\nb".
            if (System.Web.HttpContext.Current.Request.Browser.Type.ToLower().IndexOf("firefox") != -1)
            {
                Regex r = new Regex(@"(\n)+");
                _msgText = r.Replace(_msgText, "\n");
            }
            else
            {
                Regex r = new Regex(@"(\r\n)+");
                _msgText = r.Replace(_msgText, "\r\n");
            }

            bool _isSpam;
            Jallavik.Cms.MessageBoardData _SaveMessageData = new Jallavik.Cms.MessageBoardData();

            _SaveMessageData.MessageText = _msgText;
            // The message targets the resolved ObjectID, unless a messageId argument is present; a
            // reply then targets its parent message.
            _SaveMessageData.LanguageId = Connection.api.ContentLanguage;
            _SaveMessageData.ObjectId = ObjectID;
            if (PostBackData["messageId"] != null && PostBackData["messageId"] != "")
            {
                _SaveMessageData.ObjectId = System.Convert.ToInt64(PostBackData["messageId"]);
            }
            _SaveMessageData.ObjectType = this._ObjectType;

            // A missing page argument converts to 0. __ecmfirstapprove=true forces page 1 when the
            // approve tab is first opened, and pageindex follows _currentPage so the API fetches
            // that page.
            this._currentPage = Convert.ToInt32(PostBackData["__ecmcurrentpage"]);
            if (PostBackData["__ecmfirstapprove"] != null && PostBackData["__ecmfirstapprove"] == "true")
            {
                this._currentPage = 1;
            }
            this.pageindex = this._currentPage;
            long _ecmid = Convert.ToInt64(PostBackData["__ecmid"]);
            string action = PostBackData["__ecmmsgaction" + this.ClientID];

            // Forces Fill to rebuild even though nothing marked the control dirty.
            this._ExecuteFillOnCallBack = true;
            // The argument is the client-side copy of approveTab.ToString(), so only "True"
            // reopens the approve tab; when the key is absent, approveTab keeps its value.
            if (PostBackData["approveTab" + this.ClientID] != null)
            {
                if (PostBackData["approveTab" + this.ClientID] == "True")
                {
                    this.approveTab = true;
                }
                else
                {
                    this.approveTab = false;
                }
            }
            // The spam check runs before any action, including deletes and approvals. Replies are
            // checked with the Reply type against the parent id; everything else uses the board's
            // type.
            if (!string.IsNullOrEmpty(PostBackData["ReplyContributionText" + this.ClientID]))
            {
                _isSpam = Connection.IsSpamMessageBoard(_SaveMessageData.ObjectId, Jallavik.Cms.Common.EkEnumeration.MessageBoardObjectType.Reply, Connection.api.UserId, _SaveMessageData.MessageText, this.SpamControlType, this.SpamTimeSpan);
            }
            else
            {
                _isSpam = Connection.IsSpamMessageBoard(_SaveMessageData.ObjectId, this.ObjectType, Connection.api.UserId, _SaveMessageData.MessageText, this.SpamControlType, this.SpamTimeSpan);
            }
            // With Custom spam control the registered handler's answer replaces the API result
            // entirely.
            if (this.SpamControlType == Jallavik.Cms.Common.EkEnumeration.MessageBoardSpamControlType.Custom)
            {
                _isSpam = this._CustomSpamHandler(_SaveMessageData.ObjectId, this.ObjectType, Connection.api.UserId, _SaveMessageData.MessageText, this.SpamTimeSpan);
            }
            if (!_isSpam)
            {
                switch (action)
                {
                    case "goback":
                        break;
                    case "savemessage":
                        // Anonymous users, with user id 0, cannot save comments; the login message
                        // becomes the error and nothing is stored.
                        if (Connection.api.UserId == 0)
                        {
                            this._Error = "<div class=\"ekCommentError\">" + Connection.api.EkMsgRef.GetMessage("login to add comments msg") + "</div>";
                            break;
                        }
                        try
                        {
                            SaveMessage(_SaveMessageData);
                        }
                        catch (Exception ex)
                        {
                            this._Error = "<div class=\"ekCommentError\">" + ex.Message.ToString() + "</div>";
                        }
                        break;
                    case "deletemessage":
                        // With __parentmessageid the item is a reply: it is deleted as a Reply
                        // under that parent and the parent's replies are reloaded so the open list
                        // stays current. Otherwise a top-level entry is deleted.
                        long _itemId = _ecmid;
                        if (PostBackData["__parentmessageid"] != null)
                        {
                            this.messageId = Convert.ToInt64(PostBackData["__parentmessageid"]);
                            Connection.DeleteMessageBoardEntry(_itemId, this.messageId, Jallavik.Cms.Common.EkEnumeration.MessageBoardObjectType.Reply, this.AllowModeration());
                            this._replyMessage = Connection.GetMessageReplies(this.messageId, Connection.api.UserId, this.AllowModeration());
                        }
                        else
                        {
                            this.DeleteMessageEntry(_itemId);
                        }
                        // On the approve tab the unapproved list is reloaded so the render stays
                        // on that tab's data.
                        if (this.approveTab == true)
                        {
                            this.GetUnApprovedList();
                        }
                        this.hdnPageIndex = this.SetPageIndex(this.pageindex);
                        break;
                    case "approvemessage":
                        if (PostBackData["__parentmessageid"] != null)
                        {
                            this.messageId = Convert.ToInt64(PostBackData["__parentmessageid"]);
                            // Approving a reply mirrors deleting one: it is approved under its
                            // parent, and the parent's replies are reloaded.
                            Connection.ApproveMessageBoardEntry(_ecmid, this.messageId, Jallavik.Cms.Common.EkEnumeration.MessageBoardObjectType.Reply, this.AllowModeration());
                            this._replyMessage = Connection.GetMessageReplies(this.messageId, Connection.api.UserId, this.AllowModeration());
                        }
                        else
                        {
                            Connection.ApproveMessageBoardEntry(_ecmid, this.ObjectID, this.ObjectType, this.AllowModeration());
                        }
                        if (this.approveTab == true)
                        {
                            this.GetUnApprovedList();
                        }
                        break;
                    case "replymessage":
                        // The reply is saved as a Reply whose ObjectId is the messageId argument
                        // set above. replySuccess becomes true when the board is not moderated, or
                        // when it is and the saved data reports AllowModeration.
                        _SaveMessageData.ObjectType = Jallavik.Cms.Common.EkEnumeration.MessageBoardObjectType.Reply;
                        try
                        {
                            Jallavik.Cms.MessageBoardData _replyData = SaveMessage(_SaveMessageData);
                            if ((this.Moderate == true && _replyData.AllowModeration) || this.Moderate == false)
                            {
                                this.replySuccess = true;
                            }
                            this.messageId = Convert.ToInt64(PostBackData["messageId"]);
                        }
                        catch (Exception ex)
                        {
                            this._Error = "<div class=\"ekCommentError\">" + ex.Message.ToString() + "</div>";
                        }
                        this.hdnPageIndex = this.SetPageIndex(this.pageindex);
                        break;
                    case "getreplymessage":
                        try
                        {
                            // Loads the replies of the clicked message and records it as
                            // messageId, which GetDefaultDisplayString uses to place them and show
                            // the close link.
                            this._replyMessage = Connection.GetMessageReplies(_ecmid, Connection.api.UserId, AllowModeration());
                            this.messageId = _ecmid;
                        }
                        catch (Exception ex)
                        {
                            this._Error = "<div class=\"ekCommentError\">" + ex.Message.ToString() + "</div>";
                        }
                        this.hdnPageIndex = this.SetPageIndex(this.pageindex);
                        break;
                    case "getapprovetabmessages":
                        try
                        {
                            // Turns the approve tab on and loads the first requested page of
                            // unapproved entries.
                            this.approveTab = true;
                            this.GetUnApprovedList();
                        }
                        catch (Exception ex)
                        {
                            this._Error = "<div class=\"ekCommentError\">" + ex.Message.ToString() + "</div>";
                        }
                        this.hdnPageIndex = this.SetPageIndex(this.pageindex);
                        break;
                    case "selectapprovetabmessages":
                        // Checks every box on the current page; the list is reloaded so the render
                        // shows the new state.
                        this.selectApproveMessages = true;
                        this.GetUnApprovedList();
                        this.hdnPageIndex = this.SetPageIndex(this.pageindex);
                        break;
                    case "deselectapprovetabmessages":
                        this.selectApproveMessages = false;
                        this.GetUnApprovedList();
                        this.hdnPageIndex = this.SetPageIndex(this.pageindex);
                        break;
                    case "selectallapprovetabmessages":
                        // Marks everything on all pages as selected, so the checkboxes render
                        // checked and the Approve button sends the select-all flag.
                        this.selectAllMessages = true;
                        this.approveTab = true;
                        this.GetUnApprovedList();
                        this.hdnPageIndex = this.SetPageIndex(this.pageindex);
                        break;
                    case "approveselectedmessages":
                        {
                            // Approving always returns to the approve tab.
                            this.approveTab = true;
                        }
                        if (PostBackData["_itemlist"] != null)
                        {
                            // The checkbox id prefix is replaced with a space and the list split
                            // on commas. long.TryParse allows the leading space, and values that
                            // are not positive or do not parse are skipped. For example,
                            // "B1_chkApproveMsg5,B1_chkApproveMsg9" gives 5 and 9.
                            string[] _arrayItems = PostBackData["_itemlist"].Replace(this.ClientID + "_chkApproveMsg", " ").Split(',');
                            List<long> _lstApprove = new List<long>();
                            foreach (string id in _arrayItems)
                            {
                                long lID = 0;
                                long.TryParse(id, out lID);
                                if (lID > 0)
                                    _lstApprove.Add(lID);
                            }

                            try
                            {
                                // With the select-all flag every unapproved message of the board
                                // is approved, ignoring the checked ids; otherwise only the parsed
                                // ids are approved.
                                if (PostBackData["_selectallmessages" + this.ClientID] != null && PostBackData["_selectallmessages" + this.ClientID] == "True" )
                                {
                                    Connection.ApproveAllSelectedMessages(this.ObjectID, this.ObjectType, Connection.UserID());
                                }
                                else
                                {
                                    Connection.ApproveSelectedMessages(_lstApprove, this.ObjectID, this.ObjectType, Connection.UserID());
                                }
                            }
                            catch (Exception ex)
                            {
                                this._Error = "<div class=\"ekCommentError\">" + ex.Message.ToString() + "</div>";
                            }
                        }
                        // The unapproved list is reloaded even when no _itemlist was sent, so the
                        // tab reflects what remains.
                        this.GetUnApprovedList();
                        this.hdnPageIndex = this.SetPageIndex(this.pageindex);
                        break;
                    default:
                        {
                            this.hdnPageIndex = this.SetPageIndex(this.pageindex);
                            break;
                        }
                }
            }
            else
            {
                this._Error = "<div class=\"ekCommentError\">This Message is flagged for Spam.</div>";
            }

            // Renders with the state the action left: the preloaded list, the replies, the tab
            // flags and the page.
            Fill();
            // If the page is now empty, for example after deleting the only entry on page 3, the
            // page argument is rewritten to the previous page and the request values are reparsed
            // for the markup reader. Above page 1, _MessageBoard and Text are cleared so ReadAll
            // fetches again and BuildOutput renders again, showing page 2.
            if (_MessageBoard.Length < 1)
            {
                eventArgs = eventArgs.Replace("__ecmcurrentpage=" + Convert.ToString(this._currentPage), "__ecmcurrentpage=" + Convert.ToString(this._currentPage - 1));
                this.PostBackData = System.Web.HttpUtility.ParseQueryString(eventArgs);
                if (this.pageindex > 1)
                {
                    this.pageindex -= 1;
                    this._currentPage -= 1;
                    this._MessageBoard = null;
                    this.Text = "";
                    Fill();
                }
            }
            // The rendered text and the hidden page-index input are each URL-encoded and
            // concatenated. The client receives them after any error text through
            // GetCallbackResult.
            this._callbackresult =  Jallavik.Cms.Controls.Markup.UrlEncode(Text) + Jallavik.Cms.Controls.Markup.UrlEncode(this.hdnPageIndex);
            this.callbackwrap = false;
        }

        /// <summary>
        /// Function needs to called explicitly to make sure for using method provided by user as spam control handler.
        /// </summary>
        /// <param name="MethodAddress"></param>
        public void CustomSpamMethod(MessageBoard.CustomSpamHandler MethodAddress)
        {
            // The handler gets object id, board type, user id, message text and SpamTimeSpan, and
            // returns true when the message is spam. It is consulted only while SpamControlType is
            // Custom.
            this._CustomSpamHandler = MethodAddress;
        }

        #endregion
        #endregion
    }
}
