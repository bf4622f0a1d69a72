/*
 * Renders an activity feed for a user, a community group or a single activity, either as
 * hand-built HTML ("Builtin") or as an XML document that a chosen XSLT transforms, and handles
 * client callbacks that share an activity, open, add, delete or page its comments, and page the
 * feed. OnInit emits per-instance JavaScript functions that post callbacks. RaiseCallbackEvent
 * parses their arguments, performs the action and sets shared fields such as _activityId,
 * _commentList, the display flags and the page index, then calls Fill. Fill runs ReadAll and then
 * BuildOutput, and both renderers read those fields, so the action must be handled before Fill
 * runs. GetCallbackResult returns the URL-encoded markup.
 */
#region Using
using System;
using System.Collections.Specialized;
using System.ComponentModel;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Web.UI.HtmlControls;
using System.Xml;
using System.Collections.Generic;
using System.Xml.XPath;
using System.Xml.Xsl;
using Jallavik.Cms;
using Jallavik.Cms.API;
using Jallavik.Cms.Controls;
using Jallavik.Cms.Common;
using Jallavik.Cms.DataIO.LicenseManager;
using Jallavik.Cms.Settings.UrlAliasing.DataObjects;
using Jallavik.Cms.Framework.Settings;
using Jallavik.Cms.Framework.Settings.UrlAliasing;
using Jallavik.Cms.Content;
using Jallavik.Cms.Activity;
using Jallavik.Cms.Instrumentation;
using System.Text;
using System.Text.RegularExpressions;
#endregion

namespace Jallavik.Cms.Controls
{
    /// <summary>
    /// ActivityStream Control
    /// </summary>
    [
    DefaultProperty("DefaultObjectID"),
        ToolboxData("<{0}:ActivityStream runat=server></{0}:ActivityStream>")
    ]
    public class ActivityStream : Jallavik.Cms.Controls.EkXsltWebPart, ICallbackEventHandler
    {
        /// <summary>
        /// Backing value for CacheInterval; ReadAll passes it as the duration when it stores the
        /// feed list in the cache.
        /// </summary>
        private double CacheInterval_Renamed;

        private string m_Css = "Use Default";
        /// <summary>
        /// Set by RaiseCallbackEvent so that Fill rebuilds during a callback even when the dirty
        /// and callback check would skip the rebuild.
        /// </summary>
        private bool _ExecuteFillOnCallBack = false;
        /// <summary>
        /// Content language saved by SetContentLanguage and restored by ResetContentLanguage; zero
        /// means nothing was saved, so nothing is restored.
        /// </summary>
        private int m_LangIDBak = 0;
        private long _ObjectId;
        private bool _EnablePaging = false;
        /// <summary>
        /// Name/value pairs parsed from the callback argument string, holding the action, the ids,
        /// the page and the comment text.
        /// </summary>
        private NameValueCollection PostBackData;
        /// <summary>
        /// Set in CreateXml's finally block so later CreateXml calls do not trigger Fill again,
        /// even when the first attempt failed.
        /// </summary>
        private bool HasCalledCreateXml = false;
        /// <summary>
        /// Set by LoadData; BuildOutput leaves out the paging block while it is set.
        /// </summary>
        private bool HasCalledLoadData = false;
        /// <summary>
        /// Activity targeted by the current callback, read from __ecmid. The renderers compare it
        /// with each item's Id to decide where the share notice and the comment box appear.
        /// </summary>
        private long _activityId;
        private bool shareSuccess;
        private bool showActivityCommentBox;
        /// <summary>
        /// Comments loaded for _activityId by a comment callback; stays null when no comment action
        /// ran in this request.
        /// </summary>
        List<ActivityCommentData> _commentList;
        /// <summary>
        /// Login state computed on first read of IsLoggedIn and reused for the rest of this
        /// instance's life.
        /// </summary>
        private bool? _isLoggedIn;
        /// <summary>
        /// Set after a delete so the "view more comments" test counts the removed comment as still
        /// shown.
        /// </summary>
        private bool _isDeletingComment;
        /// <summary>
        /// Paging state built in ReadAll; BuildOutput and Paging read its TotalPages.
        /// </summary>
        private PagingInfo _Page;
        private List<ActivityData> _ActivityData;
        protected string _controlname = "ActivityStream";
        private string _ObjectParameter = string.Empty;
        private EkEnumeration.ActivityFeedType _ObjectType = EkEnumeration.ActivityFeedType.User;
        private string _callbackresult = "";
        /// <summary>
        /// Cache key for the feed list, assigned as a side effect of IsCached and then reused by
        /// ReadAll's PutCache.
        /// </summary>
        private string _identifier = string.Empty;
        /// <summary>
        /// Scratch field written by both GetDefaultDisplayString and AddActivityComments for each
        /// avatar they render.
        /// </summary>
        private string avatarPath = string.Empty;
        private string _templateUserProfile = string.Empty;
        private string _profileParamName = "id";
        /// <summary>
        /// Profile page URL used for avatar and name links; it is fetched only on BuildOutput's
        /// built-in branch and stays empty otherwise.
        /// </summary>
        private string workareaProfileTemplate = string.Empty;
        private string _templateActivity = string.Empty;
        private List<long> _excludeUserIds = new List<long>();
        private List<long> _excludeGroupIds = new List<long>();
        /// <summary>
        /// Number of comments per batch; the visible count is numberOfViews times this value.
        /// </summary>
        private int _commentsToShow = 5;
        /// <summary>
        /// Number of comment batches the client is showing; it round-trips through the __noofviews
        /// argument.
        /// </summary>
        private int numberOfViews = 1;
        /// <summary>
        /// Feed page requested from the data layer. It is kept in step with _currentPage, which
        /// feeds the page label and links.
        /// </summary>
        private int pageindex = 1;
        private int _currentPage = 1;
        private int _MaxNumber = 10;
        /// <summary>
        /// Hidden input markup appended to the callback result so the client script can read back
        /// the current page.
        /// </summary>
        private string hdnPageIndex = "";

        #region Events

        /// <summary>
        /// Occurs when an activity has been shared on the web site.
        /// </summary>
        public event EventHandler ActivityShared;

        #endregion

        #region Properties
        /// <summary>
        /// The maximum number of activities to fetch.
        /// </summary>
        [
       Bindable(true),
       Category("Jallavik"),
       DefaultValue(10),
        Description("The maximum number of results to fetch. If set to zero, there is no limit.")
   ]
        [Personalizable]
        public int MaxResults
        {
            get
            {
                return _MaxNumber;
            }
            set
            {
                // Only a changed, non-negative value is stored; a negative value is dropped
                // without error. A stored value marks the control dirty and refreshes the designer
                // view.
                if (_MaxNumber != value)
                {
                    if (value >= 0)
                    {
                        _MaxNumber = value;
                        SetDirty();
                        DesignTimeFill();
                    }
                }
            }
        }

        /// <summary>
        /// This property sets the stylesheet for the control.
        /// </summary>
        [
        Bindable(true),
        Category("Jallavik"),
        DefaultValue("Use Default"),
        TypeConverter(typeof(CssTypeConverter)),
        Description("Sets the Css for the control. Select either 'Use Default', 'None', or enter a path to a custom Css file. The location can be relative or absolute.")
    ]
        [Personalizable]
        public string Stylesheet
        {
            get
            {
                return m_Css;
            }
            set
            {
                m_Css = value;
                SetDirty();
            }
        }

        /// <summary>
        /// Gets or sets the Querystring parameter to read a object ID dynamically.
        /// </summary> 
        [
    Bindable(true),
    Category("Jallavik"),
    Description("Gets or sets the Querystring parameter to read a object ID dynamically. To use the default object ID, leave blank."),
    DefaultValue(""),
    TypeConverter(typeof(DynamicContentIDTypeConverter)) 
    ]
        [Personalizable]
        public string DynamicObjectParameter
        {
            get
            {
                return _ObjectParameter;
            }
            set
            {
                // The value is checked by CheckForSpecialChars before it is stored.
                CheckForSpecialChars("DynamicObjectParameter", value);
                _ObjectParameter = value;
                SetDirty();
            }
        }

        /// <summary>
        /// How long, in minutes, to store this control's listing data to 
        /// improve performance.
        /// </summary>
        [
             Bindable(true),
             Category("Jallavik"),
             Description("Sets the amount of time the server control’s data is cached. The default is 0 (zero). This is the amount of time, in seconds, a control’s data is cached. For example, if you want to cache the data for five minutes, you set the CacheInterval property to 300 (three hundred)."),
             DefaultValue(0)
    ]
        [Personalizable]
        public virtual double CacheInterval
        {
            get
            {
                return CacheInterval_Renamed;
            }
            set
            {
                // Dirty marking and the designer refresh happen only when the value actually
                // changes.
                if (CacheInterval_Renamed != value)
                {
                    CacheInterval_Renamed = value;
                    SetDirty();
                    DesignTimeFill();
                }
            }
        }

        /// <summary>
        /// This property enables paging if total records exceeds MaxResult 
        /// value.
        /// </summary>
        [
    Bindable(true),
    Category("Jallavik"),
    Description("Enables paging if total records exceeds MaxResult value. This property, in conjunction with the MaxResults property, lets site visitors view an unlimited number of document items while controlling the amount of screen space. To accomplish this, the display is limited to the number set in the MaxResults property. If you set this property to true, and the number of items exceeds the MaxResults number, navigation aids appear below the last item."),
    DefaultValue(false)
    ]
        [Personalizable]
        public bool EnablePaging
        {
            get
            {
                return _EnablePaging;
            }
            set
            {
                if (_EnablePaging != value)
                {
                    _EnablePaging = value;
                    SetDirty();
                    DesignTimeFill();
                }
            }
        }

        /// <summary>
        /// This Property is used to retrieve or set Xslt to be used in rendering 
        /// the control. This is the underlying Xslt.
        /// </summary>
        [
       Bindable(true),
       Category("Jallavik"),
       Description("The Xslt to use to render the control (optional)"),
       TypeConverter(typeof(XsltActivityStreamTypeConverter)),
       DefaultValue("Builtin")
        ]
        [Personalizable]
        public override string DisplayXslt
        {
            get
            {
                return base.DisplayXslt;
            }
            set
            {
                // The control is marked dirty before the base property takes the new value, and
                // the designer view is refreshed afterwards.
                if (base.DisplayXslt != value)
                {
                    SetDirty();
                    base.DisplayXslt = value;
                    DesignTimeFill();
                }
            }
        }

        /// <summary>
        /// This property is the DefaultObjectID of this user.
        /// </summary>
        [
        Bindable(true),
        Category("Jallavik"),
        Description("The default object ID for this control to use when there is no matching dynamic parameter value passed."),
        DefaultValue(0),
        ]
        public long DefaultObjectID
        {
            get
            {
                return _ObjectId;
            }
            set
            {
                // A change marks the control dirty and refreshes the designer view; ObjectID falls
                // back to this value.
                if (_ObjectId != value)
                {
                    SetDirty();
                    _ObjectId = value;
                    DesignTimeFill();
                }
            }
        }

        /// <summary>
        /// This property gets\sets the FeedType of this Activitystream.
        /// </summary>
        [
   Bindable(true),
   Category("Jallavik"),
   Description("Select the type of object with which this control is associated. Choices are:  User and CommunityGroup."),
   DefaultValue(Jallavik.Cms.Common.EkEnumeration.ActivityFeedType.User)
        ]
        public EkEnumeration.ActivityFeedType ObjectType
        {
            get
            {
                return _ObjectType;
            }
            set
            {
                if (_ObjectType != value)
                {
                    SetDirty();
                    _ObjectType = value;
                    DesignTimeFill();
                }
            }
        }


        /// <summary>
        /// This property sets the URL which must point to the file ajaxUserProfile.aspx
        /// </summary>
        [
Category("Jallavik"),
Description("The URL to launch a new window with, when a member clicks the avatar shown in the activitystream browse users screen (used to get more information on a potential message recipient). Optional."),
TypeConverter(typeof(string)),
DefaultValue(""),
    ]
        public string TemplateUserProfile
        {
            get
            {
                return _templateUserProfile;
            }
            set
            {
                _templateUserProfile = value;
                SetDirty();
            }
        }

        /// <summary>
        /// This property sets the URL of the page that shows a single activity.
        /// </summary>
        [
Category("Jallavik"),
Description("The URL to launch a new window with only the activity, when a member clicks the time lapse for any activity(used to get URL for a single acitivity). Optional."),
TypeConverter(typeof(string)),
DefaultValue(""),
    ]
        public string TemplateActivity
        {
            get
            {
                return _templateActivity;
            }
            set
            {
                _templateActivity = value;
                SetDirty();
            }
        }

        /// <summary>
        /// This property sets the parameter name to pass on the URL, the profile/location pages.
        /// </summary>
        [
Category("Jallavik"),
TypeConverter(typeof(string)),
Description("The parameter name to pass on the querystring to the profile and location pages, which will be set to the ID of the user that was clicked on."),
DefaultValue("id"),
    ]
        public string ProfileParamName
        {
            get
            {
                return _profileParamName;
            }
            set
            {
                _profileParamName = value;
                SetDirty();
            }
        }

        /// <summary>
        /// This property gets\sets the user ids that must be excluded in this Activitystream.
        /// </summary>
        [
        Category("Jallavik"),
        Description("The array of user ids whose activites will not appear in the activity stream."),
        Browsable(false)        ]
        public List<long> ExcludeUserIds
        {
            get
            {
                return _excludeUserIds;
            }
            set
            {
                _excludeUserIds = value;
                SetDirty();
            }
        }

        /// <summary>
        /// This property gets\sets the group ids that must be excluded in this Activitystream.
        /// </summary>
        [
        Category("Jallavik"),
        Description("The array of group ids whose activites will not appear in the activity stream."),
        Browsable(false)]
        public List<long> ExcludeGroupIds
        {
            get
            {
                return _excludeGroupIds; 
            }
            set
            {
                _excludeGroupIds = value;
                SetDirty();
            }
        }

        /// <summary>
        /// How many comments to display , paging.
        /// </summary>
        [
            Bindable(true),
            Category("Jallavik"),
            Description("The maximum number of comments to fetch at a time."),
            DefaultValue(5)
    ]
        [Personalizable]
        public int CommentsToShow
        {
            get
            {
                return _commentsToShow;
            }
            set
            {
                // Same rule as MaxResults: only a changed, non-negative value is stored and
                // triggers a refill.
                if (_commentsToShow != value)
                {
                    if (value >= 0)
                    {
                        _commentsToShow = value;
                        SetDirty();
                        DesignTimeFill();
                    }
                }
            }
        }


        #endregion

        #region Public Methods

        /// <summary>
        /// This Method is used to test if the content control is static or dynamic.
        /// </summary>
        protected bool Static
        {
            get
            {
                // The parameter counts as static when it is blank after trimming or when it equals
                // the value at index 1 of the converter's standard values list.
                DynamicContentIDTypeConverter cc = new DynamicContentIDTypeConverter();
                System.ComponentModel.TypeConverter.StandardValuesCollection curList = new System.ComponentModel.TypeConverter.StandardValuesCollection(cc.GetStandardValues());
                if ((curList[1].ToString() == DynamicObjectParameter.Trim()) || (DynamicObjectParameter.Trim() == string.Empty))
                {
                    return true;
                }
                else
                {
                    return false;
                }
            }

        }

        /// <summary>
        /// This Method is used to get the User Post's ID.
        /// </summary>
        protected long ObjectID
        {
            get
            {
                // Resolution order: at design time DefaultObjectID is returned. For a static
                // parameter DefaultObjectID is used, except that a User feed with a default of 0
                // falls back to the signed-in user's ID. A dynamic parameter is looked up first,
                // and the same fallback applies when the lookup yields 0.
                if (DesignTime)
                {
                    return DefaultObjectID;
                }
                else if (Static)
                {
                    if ((_ObjectType == EkEnumeration.ActivityFeedType.User) && (DefaultObjectID == 0))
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
                    // For example, with ObjectType User, DefaultObjectID 0 and a lookup that
                    // returns 0, the result is Connection.UserID(), the current user.
                    long id = GetObjectIdParameter();

                    if (id == 0)
                    {
                        if ((_ObjectType == EkEnumeration.ActivityFeedType.User) && (DefaultObjectID == 0))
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
                        return id;
                    }
                    
                }
            }
        }
        #endregion

        #region Helpers
        private long GetObjectIdParameter() 
        {
            // Any exception from the lookup is swallowed and returns 0, which sends ObjectID to
            // its fallback rules.
            try
            {
                if (DynamicObjectParameter != "")
                {
                    return GetContentParameter(DynamicObjectParameter);
                }
                else
                {
                    // With no parameter name, a User feed uses the API's current user ID and every
                    // other feed type yields 0.
                    if (ObjectType == EkEnumeration.ActivityFeedType.User)
                    {
                        return Connection.api.UserId;
                    }
                    return 0;
                }
            }
            catch
            {
                return 0;
            }
        }
        #endregion
        /// <summary>
        /// Constructor.
        /// </summary>
        public ActivityStream()
        {
            // Sets the built-in renderer and the default stylesheet choice as the starting values.
            base.DisplayXslt = "Builtin";
            m_Css = "Use Default";
        }



        #region Events
        /// <summary>
        /// The Init event is the first step in a web server control's life cycle. Once
        /// a control is instantiated, Init is the first event that it fires. This event
        /// provides an opportunity for you to write code that initializes a control, which can
        /// then be further customized in events that occur later.
        /// </summary>
        protected override void OnInit(EventArgs e)
        {
            // Set before base.OnInit runs, so the base class sees the flag during its own
            // initialisation.
            DoInitFill = false;

            base.OnInit(e);

            if (RunTime)
            {
                // Scripts and styles are registered only on full page requests; callback requests
                // return just the result string.
                if (!Page.IsCallback) //only call for runtime only
                {
                    JS.RegisterJSInclude(this, CommonApi.Current.ApplicationPath + "/java/ajax.js", "AjaxScript");

                    RegisterCSS(Stylesheet, "ActivityStream", Connection.GetApplicationPath() + "csslib/ActivityStream/activityStream.css");

                    // Builds the client call that sends "args" to RaiseCallbackEvent and passes
                    // the reply to IAjax.DisplayResult, or to IAjax.DisplayError on failure. Each
                    // generated function below ends by running this call.
                    string _CallbackResult = this.Page.ClientScript.GetCallbackEventReference(this, "args", "IAjax.DisplayResult", "context", "IAjax.DisplayError", false);
                    StringBuilder sCallback = new StringBuilder();
                    // Function names carry ClientID so several instances on one page do not
                    // overwrite each other. Each function prepends its context string (control,
                    // action and ids) to the arguments.
                    sCallback.Append("window._LoadActivityFeed" + this.ClientID + " = function(args,context){args=context+\"&\"+args;" + _CallbackResult + "}\n ");
                    // Reads the hidden <ClientID>_pageindex input and appends it as
                    // __ecmcurrentpage so the server re-renders the same page. When that input is
                    // absent, no page argument is sent at all.
                    sCallback.Append("window._ShareActivity" + this.ClientID + " = function(args,context){var pageIndx=\"1\";if (document.getElementById(\"" + this.ClientID + "_pageindex\") != null ) {pageIndx = document.getElementById(\"" + this.ClientID + "_pageindex\").value; args=args+\"&__ecmcurrentpage=\"+pageIndx; }args=context+\"&\"+args;" + _CallbackResult + "}\n ");
                    sCallback.Append("window._CommentActivity" + this.ClientID + " = function(args,context){var pageIndx=\"1\";if (document.getElementById(\"" + this.ClientID + "_pageindex\") != null ) {pageIndx = document.getElementById(\"" + this.ClientID + "_pageindex\").value; args=args+\"&__ecmcurrentpage=\"+pageIndx; }args=context+\"&\"+args;" + _CallbackResult + "}\n ");
                    // Trims the comment text and sends it only when it is 1 to 999 characters
                    // long, disabling the comment button first; otherwise it shows a localized
                    // alert and returns false.
                    sCallback.Append("window._ValidateCommentMsg" + this.ClientID + " = function(args,context){var sName = 'commentText' + \"" + this.ClientID + "\" ;var iNameLen=document.getElementById(sName).value; iNameLen = $jallavik.trim(iNameLen);if((iNameLen.length>0)&&(iNameLen.length<1000)){var bCommentBtn = document.getElementById(\"commentBtn" + this.ClientID + "\");bCommentBtn.disabled=true;var pageIndx=\"1\";if (document.getElementById(\"" + this.ClientID + "_pageindex\") != null ) {pageIndx = document.getElementById(\"" + this.ClientID + "_pageindex\").value; args=args+\"&__ecmcurrentpage=\"+pageIndx; }args=context+\"&\"+args;" + _CallbackResult + "}else{alert(\"" + Connection.api.EkMsgRef.GetMessage("js required comment fields length invalid") + "\");return false;}}\n ");
                    // Asks for confirmation first; a declined prompt sends nothing and returns
                    // false.
                    sCallback.Append("window._DeleteActivityComment" + this.ClientID + " = function(args,context){var answer =\"\";answer=confirm(\"" + String.Format(Connection.api.EkMsgRef.GetMessage("js:Are you sure you want to delete this post")) + "\");if(answer){var pageIndx=\"1\";if (document.getElementById(\"" + this.ClientID + "_pageindex\") != null ) {pageIndx = document.getElementById(\"" + this.ClientID + "_pageindex\").value; args=args+\"&__ecmcurrentpage=\"+pageIndx; }args=context+\"&\"+args;" + _CallbackResult + "} else {return false;}}\n");
                    sCallback.Append("window._ShowMoreComments" + this.ClientID + " = function(args,context){var pageIndx=\"1\";if (document.getElementById(\"" + this.ClientID + "_pageindex\") != null ) {pageIndx = document.getElementById(\"" + this.ClientID + "_pageindex\").value; args=args+\"&__ecmcurrentpage=\"+pageIndx; }args=context+\"&\"+args;" + _CallbackResult + "}\n ");
                    JS.RegisterJSBlock(this, sCallback.ToString(), this.ClientID + "_JS");
                }
            }
        }

        /// <summary>
        /// This method Fills this Control with its contents.
        /// </summary>
        public override void Fill()
        {

            // The whole feed depends on the social feature; without it the control shows or
            // records a locked message instead of data.
            if (Connection.IsFeatureEnable(Feature.Social, RunTime))
            {
                // Rebuilds when the control is dirty and CallBackCheck agrees, or unconditionally
                // when a callback forced it. SetClean afterwards stops a second Fill in the same
                // request from querying again.
                if ((Dirty && CallBackCheck()) || (_ExecuteFillOnCallBack == true))
                {
                    _FillCount++;
                    ReadAll();
                    BuildOutput();
                    SetClean();
                }
            }
            else
            {
                // At design time the message becomes the visible Text; at run time it goes to
                // _Error. Clearing Dirty stops further fill attempts.
                if (DesignTime)
                {
                    Text = string.Format(Connection.GetMessage("feature locked error"));
                }
                else
                {
                    _Error = string.Format(Connection.GetMessage("feature locked error"));
                }
                Dirty = false;
            }
        }

        protected override void Render(HtmlTextWriter writer)
        {
            base.Render(writer);
        }

        /// <summary>
        /// Lets a caller supply the list. ReadAll queries only while _ActivityData is null, but it
        /// still replaces the supplied list with a cached one when caching applies. Paging links
        /// are suppressed afterwards.
        /// </summary>
        public void LoadData(List<ActivityData> activityList)
        {
            HasCalledLoadData = true;
            _ActivityData = activityList;
        }

        /// <summary>
        /// This Method reads in all records for the Control.
        /// </summary>
        protected void ReadAll()
        {
            if (!DesignTime)
            {
                // The API content language is switched for the duration of the read and restored
                // at the end.
                SetContentLanguage();

                // The cache is read only when paging is off, because the key carries no page
                // number. IsCached also assigns _identifier, and it is evaluated under the same
                // RunTime and !EnablePaging conditions that guard PutCache below, so the key is
                // always set before it is stored.
                if (RunTime && !EnablePaging && IsCached() && Cache.Cacheable(false))
                {
                    _ActivityData = (List<ActivityData>)Cache.GetCache(_identifier);
                }
                if (_ActivityData == null)
                {
                    // One page holds MaxResults records, starting at pageindex, newest first by
                    // activity Id.
                    _Page = new PagingInfo(MaxResults);
                    _Page.CurrentPage = pageindex;
                    ActivityCriteria ActivityCriteria = new ActivityCriteria();                    
                    ActivityCriteria.PagingInfo = _Page;
                    ActivityCriteria.OrderByDirection = EkEnumeration.OrderByDirection.Descending;
                    ActivityCriteria.OrderByField = ActivityProperty.Id;

                    // Exclusion filters are added only for non-empty lists.
                    if (ExcludeUserIds.Count > 0)
                    {
                        ActivityCriteria.AddFilter(ActivityProperty.ActionUserId, CriteriaFilterOperator.NotIn, ExcludeUserIds);
                    }
                    if (ExcludeGroupIds.Count > 0)
                    {
                        // Excluding groups also restricts results to local-scope activities,
                        // filtered on LocalUserId.
                        ActivityCriteria.AddFilter(ActivityProperty.Scope, CriteriaFilterOperator.EqualTo, Jallavik.Cms.Common.EkEnumeration.ActivityScope.Local);
                        ActivityCriteria.AddFilter(ActivityProperty.LocalUserId, CriteriaFilterOperator.NotIn, ExcludeGroupIds);

                    }
                    //Display your status stream
                    if ((Connection.api.UserId != ObjectID) && (ObjectType == EkEnumeration.ActivityFeedType.User))
                    {
                        _ActivityData = Connection.GetListForUser(ObjectID, _Page);
                    }
                    else if (ObjectType == EkEnumeration.ActivityFeedType.Activity)
                    {
                        // A single-activity feed wraps the one activity looked up by ObjectID in a
                        // list, so the renderers can treat it like any other feed.
                        ActivityData activity = Connection.GetActivity(ObjectID);
                        _ActivityData = new List<ActivityData>();
                        _ActivityData.Add(activity);

                    }
                    else
                    {
                        // The viewer's own user feed and other feed types use the full criteria,
                        // together with the type and the object ID.
                        _ActivityData = Connection.GetList(ActivityCriteria, ObjectType, ObjectID);
                    }
                    // Only a non-null result is cached, under the key set by IsCached, for
                    // CacheInterval.
                    if (RunTime && !EnablePaging && _ActivityData != null && Cache.Cacheable(false))
                    {
                        Cache.PutCache(_identifier, _ActivityData, CacheInterval);
                    }
                }
                ResetContentLanguage();
            }
        }


        /// <summary>
        /// This Method is used to render the output of the Control.
        /// </summary>
        protected override void BuildOutput()
        {
            // Title is set to a single space rather than left empty.
            Title = " ";
            if (DesignTime)
            {
                Text = DesignTimeParse(_controlname + "[ObjectID=" + this.DefaultObjectID + "]");
                return;
            }

            if (RunTime)
            {
                // A named XSLT goes through CreateXml and the transform; "Builtin" in any letter
                // case uses hand-built HTML; "None" renders nothing. An empty string fails both
                // tests, so it also renders nothing.
                if ((DisplayXslt != "") && (DisplayXslt != "None") && (DisplayXslt.ToLower() != "Builtin".ToLower()))
                {
                    CreateXml();
                    Text += GetDisplayString();
                }
                else if ((DisplayXslt != "None") && (DisplayXslt.ToLower() == "Builtin".ToLower()))
                {
                    // The workarea profile template is fetched here so the built-in links can
                    // point at it.
                    workareaProfileTemplate = Connection.GetWorkareaProfileTemplate("user");
                    Text += GetDefaultDisplayString();

                }

                // The paging block is added only when some markup was produced, paging is on, no
                // list came from LoadData, and the viewer is logged in.
                if (Text.Length > 0)
                {
                    if (EnablePaging && !HasCalledLoadData)
                    {
                        if (IsLoggedIn)
                        {
                            Text = Text + "<div class=\"ekActivityFeedPaging\">\r\n";
                            Text = Text + Paging() + "\r\n";
                            // AddPageLink's wrapping table tags are removed, and its links call
                            // _LoadActivityFeed<ClientID> to fetch another page.
                            Text = Text + "<div class=\"ekPageControl\">\r\n" + AddPageLink("", _Page.TotalPages, _currentPage, ClientID, "_LoadActivityFeed" + this.ClientID, "").Replace("<table><tr><td></td></tr><tr><td>", "").Replace("</td></tr></table>", "") + "\r\n</div>\r\n";
                            Text = Text + "</div>\r\n";
                        }
                    }
                }
            }
        }


        /// <summary>
        /// This Method is used to build the xml document for the XSLT to render.
        /// </summary>
        protected override void CreateXml()
        {
            // Loads the data on demand when CreateXml is called before any fill, for example
            // through XmlDoc.
            if (!DesignTime && (_ActivityData == null) && !HasCalledCreateXml)
                Fill();

            try
            {
                // The document is built once, only when there are activities and _Doc is still
                // empty, so repeated calls reuse it and an empty feed leaves _Doc empty.
                if (_ActivityData != null && _ActivityData.Count > 0 && _Doc.InnerXml == "")
                {
                    StringBuilder sb = new StringBuilder();
                    sb.Append("<ActivityFeeddata>");
                    string appPath = Connection.GetApplicationPath();
                    // Each value is the query prefix for the parameter, such as "?id" or "&id",
                    // depending on whether the template URL already has a query string.
                    string userProfileParamName = GetProfileParamName(TemplateUserProfile);
                    string activityProfileParamName = GetProfileParamName(TemplateActivity);
                    string workareaProfileParamName = GetProfileParamName(workareaProfileTemplate);
                    // Header elements appear once per document, before the entries, and give the
                    // XSLT the link templates, paths, client ID and callback state.
                    sb.Append("<userProfileParamName>" + EkFunctions.XmlSafe(userProfileParamName) + "</userProfileParamName>");
                    sb.Append("<activityProfileParamName>" + EkFunctions.XmlSafe(activityProfileParamName) + "</activityProfileParamName>");
                    sb.Append("<workareaProfileParamName>" + EkFunctions.XmlSafe(workareaProfileParamName) + "</workareaProfileParamName>");
                    sb.Append("<templateUserProfile>" + EkFunctions.XmlSafe(TemplateUserProfile) + "</templateUserProfile>");
                    sb.Append("<templateActivity>" + EkFunctions.XmlSafe(TemplateActivity) + "</templateActivity>");
                    sb.Append("<workareaProfileTemplate>" + EkFunctions.XmlSafe(workareaProfileTemplate) + "</workareaProfileTemplate>");
                    sb.Append("<appPath>" + EkFunctions.XmlSafe(appPath) + "</appPath>");
                    sb.Append("<sitePath>" + EkFunctions.XmlSafe(Connection.api.SitePath) + "</sitePath>");
                    sb.Append("<workareaProfileTemplate>" + EkFunctions.XmlSafe(workareaProfileTemplate) + "</workareaProfileTemplate>");
                    sb.Append("<clientID>" + EkFunctions.XmlSafe(ClientID) + "</clientID>");
                    sb.Append("<activityId>" + EkFunctions.XmlSafe(_activityId.ToString()) + "</activityId>");
                    sb.Append("<currentUserId>" + EkFunctions.XmlSafe(Connection.api.UserId.ToString()) + "</currentUserId>");
                    sb.Append("<numberOfViews>" + EkFunctions.XmlSafe(numberOfViews.ToString()) + "</numberOfViews>");
                    foreach (ActivityData item in _ActivityData)
                    {
                        string avatarPath;
                        // A blank avatar falls back to the default member image under the
                        // application path.
                        if (item.ActionUser.Avatar == string.Empty)
                        {
                            avatarPath = appPath + "images/application/member_default.gif";
                        }
                        else
                        {
                            avatarPath = item.ActionUser.Avatar;
                        }

                        string userAlias = GetUserAlias(item.ActionUser.Id);
                        sb.Append("<entry>");
                        sb.Append("<id>" + EkFunctions.XmlSafe(item.Id.ToString()) + "</id>");
                        sb.Append("<avatarPath>" + EkFunctions.XmlSafe(avatarPath) + "</avatarPath>");
                        // The date is converted from UTC to the user's time zone as text, and
                        // GetDateXML adds a second, structured date element.
                        sb.Append("<datecreated>" + EkFunctions.XmlSafe(EkFunctions.ConvertDateTimeUtcToClient(item.Date, CommonApi.Current.RequestInformationRef.UserTimeZone).ToString()) + "</datecreated>");
                        sb.Append(EkFunctions.GetDateXML(item.Date, "datecreatedDate"));
                        sb.Append("<activity>" + EkFunctions.XmlSafe(item.Message) + "</activity>");
                        sb.Append("<languageid>" + EkFunctions.XmlSafe(item.LanguageId.ToString()) + "</languageid>");
                        sb.Append("<objectid>" + EkFunctions.XmlSafe(item.ObjectId.ToString()) + "</objectid>");
                        sb.Append("<activitytype>" + EkFunctions.XmlSafe(item.ActivityTypeId.ToString()) + "</activitytype>");
                        sb.Append("<userid>" + EkFunctions.XmlSafe(item.ActionUser.Id.ToString()) + "</userid>");
                        sb.Append("<useravatar>" + EkFunctions.XmlSafe(item.ActionUser.Avatar) + "</useravatar>");
                        sb.Append("<displayname>" + EkFunctions.XmlSafe(item.ActionUser.DisplayName) + "</displayname>");
                        sb.Append("<userAlias>" + EkFunctions.XmlSafe(userAlias) + "</userAlias>");
                        sb.Append("<timeLapse>" + EkFunctions.XmlSafe(item.TimeLapse) + "</timeLapse>");
                        sb.Append("<commentCount>" + EkFunctions.XmlSafe(item.CommentCount.ToString()) + "</commentCount>");
                        // shareSuccess and showActivityCommentBox apply to the whole callback and
                        // are written the same into every entry; the XSLT must compare the entry
                        // id with activityId to place them.
                        sb.Append("<shareSuccess>" + EkFunctions.XmlSafe(GetBoolString(shareSuccess)) + "</shareSuccess>");
                        sb.Append("<showActivityCommentBox>" + EkFunctions.XmlSafe(GetBoolString(showActivityCommentBox)) + "</showActivityCommentBox>");
                        sb.Append("<canComment>" + EkFunctions.XmlSafe(GetBoolString(item.CanComment)) + "</canComment>");
                        bool showViewMoreComments = false;
                        // The comment list, loaded for _activityId only, is attached to every
                        // entry whenever it is present.
                        if (_commentList != null)
                        {
                            // Example: CommentCount 11 with 10 comments loaded gives true. After a
                            // delete, 10 loaded plus 1 gives 11, which is not greater than 11, so
                            // it gives false.
                            showViewMoreComments = (item.CommentCount > (_commentList.Count + (_isDeletingComment == true ? 1 : 0)));
                            sb.Append("<commentListCount>" + EkFunctions.XmlSafe(_commentList.Count.ToString()) + "</commentListCount>");
                            sb.Append("<activityComments>");
                            foreach (var comment in _commentList)
                            {
                                string avatarPathOfCommentUser = comment.UserAvatar;
                                if (comment.UserAvatar == string.Empty)
                                {
                                    avatarPathOfCommentUser = appPath + "images/application/member_default.gif";
                                }
                                string userAliasComment = GetUserAlias(comment.UserId);
                                // ConvertUrls rewrites the comment object itself; newlines then
                                // become <br /> and XmlSafe escapes the result for the document.
                                comment.Comment = EkFunctions.ConvertUrls(comment.Comment);
                                string commentText = comment.Comment.Replace("\n", "<br />").Replace("\r", "");
                                sb.Append("<activityComment>");
                                sb.Append("<id>" + EkFunctions.XmlSafe(comment.Id.ToString()) + "</id>");
                                sb.Append("<activityId>" + EkFunctions.XmlSafe(comment.ActivityId.ToString()) + "</activityId>");
                                sb.Append("<userId>" + EkFunctions.XmlSafe(comment.UserId.ToString()) + "</userId>");
                                sb.Append("<avatarPath>" + EkFunctions.XmlSafe(avatarPathOfCommentUser) + "</avatarPath>");                               
                                sb.Append("<displayname>" + EkFunctions.XmlSafe(comment.UserDisplayName) + "</displayname>");
                                sb.Append("<userAlias>" + EkFunctions.XmlSafe(userAliasComment) + "</userAlias>");
                                sb.Append("<comment>" + EkFunctions.XmlSafe(commentText) + "</comment>");
                                sb.Append("<timeLapse>" + EkFunctions.XmlSafe(comment.TimeLapse) + "</timeLapse>");
                                sb.Append("<canDelete>" + EkFunctions.XmlSafe(GetBoolString(comment.CanDelete)) + "</canDelete>");
                                sb.Append("</activityComment>");
                            }
                            sb.Append("</activityComments>");
                        }
                        else
                        {
                            sb.Append("<commentListCount>" + EkFunctions.XmlSafe("0") + "</commentListCount>");
                        }
                        sb.Append("<showViewMoreComments>" + EkFunctions.XmlSafe(GetBoolString(showViewMoreComments)) + "</showViewMoreComments>");
                        sb.Append("</entry>");
                    }
                    sb.Append("</ActivityFeeddata>");
                    _Doc.InnerXml = sb.ToString();
                }
            }
            catch (Exception e)
            {
                // The message lands in _Error, which GetCallbackResult puts in front of the
                // callback output.
                _Error = e.Message;
            }
            finally
            {
                HasCalledCreateXml = true;
            }

        }
        /// <summary>
        /// This Content class member can be used to perform an xpath search 
        /// on the Control.
        /// </summary>
        public override System.Xml.XmlDocument XmlDoc
        {
            get
            {
                // At design time an empty document is loaded from empty.xml so designers have
                // something to query.
                if (DesignTime)
                {
                    if (_Doc.InnerXml.Trim().Length == 0)
                    {
                        _Doc.Load(Connection.GetApplicationPath() + "/empty.xml");
                    }
                    return _Doc;
                }
                else
                {
                    // At run time reading the property builds the document first, filling the
                    // control if needed.
                    CreateXml();
                    return _Doc;
                }
            }
            set
            {
                // Assigning a document marks the control dirty so the next Fill rebuilds.
                SetDirty();
                _Doc = value;
                return;
            }
        }
        #endregion

        #region Presentation

        #region Control Generators
        private string GetDefaultDisplayString()
        {
            StringBuilder sb = new StringBuilder();
            // A visitor who is not logged in sees only the localized login prompt.
            if (IsLoggedIn)
            {
                sb.AppendLine();

                if (_ActivityData.Count > 0)
                {
                    sb.Append("<ul class=\"EkActivityList\">");
                    sb.AppendLine();

                    foreach (ActivityData item in _ActivityData)
                    {
                        sb.Append("<li class=\"EkActivityMessage\">");
                        sb.AppendLine("<div class=\"message\">");
                        sb.Append("<div class=\"avatar\">");
                        sb.AppendLine();
                        
                        // The shared avatarPath field falls back to the default member image when
                        // the avatar is blank.
                        if (item.ActionUser.Avatar == string.Empty)
                        {
                            avatarPath = Connection.GetApplicationPath() + "images/application/member_default.gif";
                        }
                        else
                        {
                            avatarPath = item.ActionUser.Avatar;
                        }
                        // The display name and avatar URL are attribute-encoded before they go
                        // into title, alt and src.
                        string displayNameAttr = HttpUtility.HtmlAttributeEncode(item.ActionUser.DisplayName);
                        string avatarSrc = HttpUtility.HtmlAttributeEncode(avatarPath);
                        // Link choice for the avatar, in order: TemplateUserProfile with the user
                        // ID, then the user's URL alias, then the workarea profile template, and
                        // finally a plain image with no link.
                        if ((TemplateUserProfile != null) && (TemplateUserProfile.Length > 0))
                        {                                                                                                                                                               
                            sb.Append("<a href=\"" + Connection.api.SitePath + TemplateUserProfile + GetProfileParamName(TemplateUserProfile) + "=" + item.ActionUser.Id + "\" title=\"" + displayNameAttr + "\"><img alt=\"" + displayNameAttr + "\" class=\"avatar\" src=\"" + avatarSrc + "\" /></a>");
                        }
                        else if (!string.IsNullOrEmpty(GetUserAlias(item.ActionUser.Id)))
                        {
                            string userAliasForLink = GetUserAlias(item.ActionUser.Id);
                            sb.Append("<a href=\"" + Connection.api.SitePath + userAliasForLink + "\" title=\"" + displayNameAttr + "\"><img alt=\"" + displayNameAttr + "\" class=\"avatar\" src=\"" + avatarSrc + "\" /></a>");
                        }
                        else if (workareaProfileTemplate != string.Empty)
                        {
                            sb.Append("<a href=\"" + Connection.api.SitePath + workareaProfileTemplate + GetProfileParamName(workareaProfileTemplate) + "=" + item.ActionUser.Id + "\" title=\"" + displayNameAttr + "\"><img alt=\"" + displayNameAttr + "\" class=\"avatar\" src=\"" + avatarSrc + "\" /></a>");
                        }
                        else
                        {
                            sb.Append("<img alt=\"" + displayNameAttr + "\" class=\"avatar\" src=\"" + avatarSrc + "\" />");
                        }

                        sb.AppendLine();
                        sb.Append("</div>");
                       
                        // The activity message is appended as HTML, just as stored.
                        sb.Append(item.Message);
                        sb.AppendLine("<ul class=\"activityStreamCommands\" >");
                        // The share link posts a callback with control, action shareactivity and
                        // __ecmid set to the item's Id; the browser decodes &amp; to & before the
                        // script runs.
                        sb.AppendLine("<li class=\"shareMessage\"><a title=\"" + Connection.api.EkMsgRef.GetMessage("lbl share") + "\" href=\"#\" onclick=\"_ShareActivity" + this.ClientID + "(IAjax.getArguements(),'control=" + this.ClientID + "&amp;__ecmmsgaction" + this.ClientID + "=shareactivity&amp;__ecmid=" + item.Id + "' );return false;\">" + Connection.api.EkMsgRef.GetMessage("lbl share") + "</a></li>");
                        sb.AppendLine("<li class=\"commandSeparator\">.</li>");

                        // The comment link shows the count in parentheses only when there is at
                        // least one comment.
                        if (item.CommentCount > 0)
                        {
                            sb.AppendLine("<li class=\"commentMessage\"><a title=\"" + Connection.api.EkMsgRef.GetMessage("comment text") + "\" href=\"#\" onclick=\"_CommentActivity" + this.ClientID + "(IAjax.getArguements(),'control=" + this.ClientID + "&amp;__ecmmsgaction" + this.ClientID + "=commentactivity&amp;__ecmid=" + item.Id + "' );return false;\">" + Connection.api.EkMsgRef.GetMessage("comment text") + "(" + item.CommentCount + ")</a></li>");
                        }
                        else
                        {
                            sb.AppendLine("<li class=\"commentMessage\"><a title=\"" + Connection.api.EkMsgRef.GetMessage("comment text") + "\" href=\"#\" onclick=\"_CommentActivity" + this.ClientID + "(IAjax.getArguements(),'control=" + this.ClientID + "&amp;__ecmmsgaction" + this.ClientID + "=commentactivity&amp;__ecmid=" + item.Id + "' );return false;\">" + Connection.api.EkMsgRef.GetMessage("comment text") + "</a></li>");
                        }
                        sb.AppendLine("</ul>");
                        sb.Append("<span class=\"EkActivityTimeSpan\">");
                        sb.AppendLine();
                        // The time label links to the single-activity page with the activity Id
                        // when TemplateActivity is set; otherwise it is plain text.
                        if ((TemplateActivity != null) && (TemplateActivity.Length > 0))
                        {
                            sb.AppendLine("<a href=\"" + Connection.api.SitePath + TemplateActivity + GetProfileParamName(TemplateActivity) + "=" + item.Id + "\">" + item.TimeLapse + "</a>");
                        }
                        else
                        {
                            sb.Append(item.TimeLapse);
                        }
                        
                        sb.AppendLine();
                        sb.Append("</span>");
                        // The shared notice appears only under the activity that was just shared.
                        if (shareSuccess && item.Id == _activityId)
                        {                            
                            sb.AppendLine("<div class=\"shareSuccess\">" + Connection.api.EkMsgRef.GetMessage("msg activity shared") + "</div>");
                        }
                        sb.AppendLine("</div>");

                        // Comments and the comment form appear only under the activity the
                        // callback targeted.
                        if (showActivityCommentBox && item.Id == _activityId)
                        {
                            if (_commentList != null && _commentList.Count > 0)
                            {
                                sb.AppendLine("<ul class=\"EkActivityComments\">");
                                foreach (var comment in _commentList)
                                {
                                    sb.AppendLine("<li class=\"CommentItem\">");
                                    sb.AppendLine(AddActivityComments(comment, item.Id));
                                    sb.AppendLine("</li>");
                                }

                                sb.AppendLine("</ul>");
                                // "View more" appears while the total exceeds the loaded comments,
                                // counting one extra after a delete, the same test as in
                                // CreateXml.
                                if (item.CommentCount > (_commentList.Count + (_isDeletingComment == true ? 1 : 0)))
                                {
                                    sb.AppendLine("<div id=\"EkViewMoreComments\" class=\"EkViewMoreComments\" >");
                                    // __noofviews carries the current batch count, which the
                                    // server increments before fetching.
                                    sb.AppendLine("<a title=\"" + Connection.api.EkMsgRef.GetMessage("lbl view more comments") + "\" href=\"#\" onclick=\"_ShowMoreComments" + this.ClientID + "(IAjax.getArguements(),'control=" + this.ClientID + "&amp;__ecmmsgaction" + this.ClientID + "=showmorecomments&amp;__ecmid=" + item.Id + "&amp;__noofviews=" + numberOfViews + "\' );return false;\">" + Connection.api.EkMsgRef.GetMessage("lbl view more comments") + "</a>");
                                    sb.AppendLine("</div>");
                                }
                            }
                            // The comment form appears only when the item allows comments.
                            if (item.CanComment)
                            {
                                sb.AppendLine("<div id=\"EkAddActivityComment" + this.ClientID + "\" name=\"EkAddActivityComment" + this.ClientID + "\"  class=\"AddActivityComment\">");
                                sb.AppendLine("<div class=\"commentBox\">");
                                // Pressing Enter clicks the comment button, which runs the length
                                // check before sending.
                                sb.AppendLine("  <textarea id=\"commentText" + this.ClientID + "\" autocomplete=\"off\" name=\"commentText" + this.ClientID + "\" class=\"ContributionText\" maxlength=\"1000\"  rows=\"0\" cols=\"0\" onKeyDown=\"if(event.keyCode ==13) document.getElementById('commentBtn" + this.ClientID + "').click()\" ></textarea>");
                                sb.AppendLine("</div>");
                                sb.AppendLine("<input type=\"button\" id=\"commentBtn" + this.ClientID + "\" value=\"" + Connection.api.EkMsgRef.GetMessage("comment text") + "\" onclick=\" _ValidateCommentMsg" + this.ClientID + "(IAjax.getArguements(),'control=" + this.ClientID + "&amp;__ecmmsgaction" + this.ClientID + "=addcomment&amp;__ecmid=" + item.Id + "&amp;__noofviews=" + numberOfViews + "');return false;\" />");
                                sb.AppendLine("</div>");
                            }
                        }
                        sb.AppendLine("</li>");

                    }
                    sb.AppendLine();
                    sb.Append("</ul>");
                }
            }
            else
            {
                sb.AppendLine();
                sb.Append("<span class=\"EkActivityLogin\"><p>" + Connection.api.EkMsgRef.GetMessage("msg login activity stream") + "</p></span>");
            }
            return sb.ToString();
        }

        /// <summary>
        /// Returns "" unless aliasing is enabled both globally and for users and an alias with text
        /// exists. The settings are read on every call.
        /// </summary>
        private string GetUserAlias(long userId)
        {
            string userAlias = "";
            AliasManager aliasManager = new AliasManager();
            AliasSettingsManager aliasSettingsManager = new AliasSettingsManager();
            AliasSettings curAliasSettings = aliasSettingsManager.Get();

            if (curAliasSettings.IsAliasingEnabled && curAliasSettings.IsUserAliasingEnabled)
            {
                AliasData alias = aliasManager.GetAlias(userId, 0, Jallavik.Cms.Common.EkEnumeration.TargetType.User);
                if (alias != null && !string.IsNullOrEmpty(alias.Alias))
                {
                    userAlias = alias.Alias;
                }
            }
            return userAlias;
        }


        /// <summary>
        /// Renders one comment: avatar, linked name, text with line breaks, time, and a delete
        /// command for the author. It writes the shared avatarPath field.
        /// </summary>
        private string AddActivityComments(ActivityCommentData item, long activityId)
        {
            StringBuilder sb = new StringBuilder();
            sb.AppendLine("<div class=\"avatar\">");
            sb.AppendLine();
            if (item.UserAvatar == string.Empty)
            {
                avatarPath = Connection.GetApplicationPath() + "images/application/member_default.gif";
            }
            else
            {
                avatarPath = item.UserAvatar;
            }
            string avatarSrc = HttpUtility.HtmlAttributeEncode(avatarPath);

            // Same link order as the activity avatar, but the title and alt use the localized
            // "avatar" label.
            if ((TemplateUserProfile != null) && (TemplateUserProfile.Length > 0))
            {
                sb.AppendLine("<a href=\"" + Connection.api.SitePath + TemplateUserProfile + GetProfileParamName(TemplateUserProfile) + "=" + item.UserId + "\" title=\"" + Connection.api.EkMsgRef.GetMessage("lbl avatar") + "\"><img alt=\"" + Connection.api.EkMsgRef.GetMessage("lbl avatar") + "\" class=\"avatar\" src=\"" + avatarSrc + "\" /></a>");
            }
            else if (GetUserAlias(item.UserId) != string.Empty)
            {
                string userAliasForLink = GetUserAlias(item.UserId);
                sb.Append("<a href=\"" + Connection.api.SitePath + userAliasForLink + "\" title=\"" + Connection.api.EkMsgRef.GetMessage("lbl avatar") + "\"><img alt=\"" + Connection.api.EkMsgRef.GetMessage("lbl avatar") + "\" class=\"avatar\" src=\"" + avatarSrc + "\" /></a>");
            }
            else if (workareaProfileTemplate != string.Empty)
            {
                sb.Append("<a href=\"" + Connection.api.SitePath + workareaProfileTemplate + GetProfileParamName(workareaProfileTemplate) + "=" + item.UserId + "\" title=\"" + Connection.api.EkMsgRef.GetMessage("lbl avatar") + "\"><img alt=\"" + Connection.api.EkMsgRef.GetMessage("lbl avatar") + "\" class=\"avatar\" src=\"" + avatarSrc + "\" /></a>");
            }
            else
            {
                sb.AppendLine("<img alt=\"" + Connection.api.EkMsgRef.GetMessage("lbl avatar") + "\"class=\"avatar\" src=\"" + avatarSrc + "\" />");
            }
            sb.AppendLine();
            sb.AppendLine("</div>");
            sb.AppendLine();
            sb.AppendLine("<div class=\"comment\">");
            sb.AppendLine();
            // URLs are converted on the comment object itself, and the display name is
            // HTML-encoded before use.
            item.Comment = EkFunctions.ConvertUrls(item.Comment);
            string displayName = HttpUtility.HtmlEncode(item.UserDisplayName);
            sb.AppendLine("<p class=\"body\">");
            sb.AppendLine("<span class=\"username\">");
            if ((TemplateUserProfile != null) && (TemplateUserProfile.Length > 0))
            {
                sb.AppendLine("<a href=\"" + Connection.api.SitePath + TemplateUserProfile + GetProfileParamName(TemplateUserProfile) + "=" + item.UserId + "\">" + displayName + "</a>");
            }
            else if (GetUserAlias(item.UserId) != string.Empty)
            {
                string userAliasForLink = GetUserAlias(item.UserId);
                sb.Append("<a href=\"" + Connection.api.SitePath + userAliasForLink + "\">" + displayName + "</a>");
            }
            else if (workareaProfileTemplate != string.Empty)
            {
                sb.Append("<a href=\"" + Connection.api.SitePath + workareaProfileTemplate + GetProfileParamName(workareaProfileTemplate) + "=" + item.UserId + "\">" + displayName + "</a>");
            }
            else
            {
                sb.AppendLine(displayName);
            }
            sb.AppendLine("<span class=\"colon\">:</span>");
            sb.AppendLine("</span>");
            sb.AppendLine();
            // The comment text goes out as HTML, with line feeds turned into <br /> and carriage
            // returns dropped.
            sb.AppendLine(item.Comment.Replace("\n", "<br />").Replace("\r", ""));
            sb.AppendLine("</p>");
            sb.AppendLine("<div class=\"metaData\">");
            sb.AppendLine();
            sb.AppendLine("<span class=\"time\">");
            sb.AppendLine(item.TimeLapse);
            sb.AppendLine("</span>");
            sb.AppendLine();
            sb.AppendLine("</div>");
            sb.AppendLine();
            sb.AppendLine("<ul class=\"commands\">");
            // The delete command appears only on the current user's own comments that also allow
            // deletion. __ecmid carries the activity and __commentid the comment.
            if (item.UserId == Connection.api.UserId)
            {
                if (item.CanDelete)
                {
                    sb.AppendLine("<li class=\"ekDeleteComment\"><a title=\"" + Connection.api.EkMsgRef.GetMessage("generic delete message") + "\" href=\"#\" onclick=\"_DeleteActivityComment" + this.ClientID + "(IAjax.getArguements(),'control=" + this.ClientID + "&amp;__ecmmsgaction" + this.ClientID + "=deletecomment&amp;__ecmid=" + activityId + "&amp;__commentid=" + item.Id + "&amp;__noofviews=" + numberOfViews + "\' );return false;\">" + Connection.api.EkMsgRef.GetMessage("generic delete title") + "</a></li>");
                }
            }
            sb.AppendLine("</ul>");

            return sb.ToString();
        }

        /// <summary>
        /// Example: "/profile.aspx" with the default name gives "?id", and "/p.aspx?x=1" gives
        /// "&amp;id"; callers then append "=" and the ID.
        /// </summary>
        private string GetProfileParamName(string profileUrl)
        {
            string temp = string.Empty;
            if (profileUrl.Contains("?"))
            {
                temp = "&" + this.ProfileParamName;
            }
            else
            {
                temp = "?" + this.ProfileParamName;
            }
            return temp;
            
        }

        private string Paging()
        {
            StringBuilder sPage = new StringBuilder();
            // A page of 0, as left by a callback that sent no page, is shown as 1.
            if (_currentPage == 0)
                _currentPage = 1;

            // An empty result with 0 pages is raised to 1 so the label reads "Page 1 of 1". This
            // also changes _Page itself.
            if (this._Page.TotalPages == 0)
                this._Page.TotalPages = 1;

            sPage.Append("<h4>" + Connection.api.EkMsgRef.GetMessage("page lbl") + "&nbsp;" + _currentPage + "&nbsp;" + Connection.api.EkMsgRef.GetMessage("lbl of") + "&nbsp;" + _Page.TotalPages + "</h4>");
            return sPage.ToString();
        }
        #endregion Control Generators

        #region Cache / LanguageID / ticket
        /// <summary>
        /// This Method sets the Content Language of the API
        /// instance.
        /// </summary>
        protected void SetContentLanguage()
        {
            // With an explicit LanguageID, the current API language is saved and replaced.
            // Otherwise the support API is given the main API's language.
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
        /// This Method resets the Content Language of the API
        /// instance.
        /// </summary>
        protected void ResetContentLanguage()
        {
            // Restores only when a language was saved; a LanguageID of 0 leaves the API untouched.
            if (m_LangIDBak != 0)
            {
                    Connection.api.ContentLanguage = m_LangIDBak;
            }
        }

        private string GetIdentifier()
        {
            // Example key: "ActivityFeedControl_42_User_7_1033" for object 42, a User feed, viewer
            // 7 and language 1033. It has no page number, so paged output is not cached.
            string identifier = "ActivityFeedControl_" + ObjectID + "_" + ObjectType + "_" + Connection.api.UserId + "_" + LanguageID;
            return identifier;
        }

        /// <summary>
        /// This Method tests is this control is already in the cache.
        /// </summary>
        protected override bool IsCached()
        {
            // Besides the result, this stores the key in _identifier for ReadAll's later PutCache.
            bool returnValue = false;
            _identifier = this.GetIdentifier();
            if (Cache.GetCache(_identifier) != null)
            {
                returnValue = true;
            }
            return returnValue;
        }
        #endregion Cache / LanguageID  / ticket

        /// <summary>
        /// This property is the IsLoggedIn of this user.
        /// </summary>
        protected bool IsLoggedIn
        {
            get
            {
                // Logged in means a positive user ID and a passing "isloggedin" permission check.
                // The result is evaluated once and then reused.
                if (_isLoggedIn == null) {
                    _isLoggedIn =  ((Connection.api.UserId > 0) && (Connection.api.EkContentRef.IsAllowed(0, 0, "users", "isloggedin", 0)));
                }

                return (bool)_isLoggedIn;                
            }
        }

        #endregion Presentation

        #region Overrides

        /// <summary>
        /// Called by the ASP.NET page framework to notify server controls that use 
        /// composition-based implementation to create any child controls they contain in preparation 
        /// for posting back or rendering.
        /// </summary>
        /// <parameter>
        /// System.Web.UI.HtmlTextWriter writer: The HtmlTextWriter object that receives 
        /// the server control content.
        /// </parameter>
        protected override void RenderContents(HtmlTextWriter writer)
        {

            try
            {
                // Records whether Text was empty before this render, so text produced only for
                // this render can be cleared once it is written.
                bool _ClearFlag = false;
                if (Text.Trim() == string.Empty)
                {
                    _ClearFlag = true;
                }
                Fill();
                // Hidden controls still fill but write nothing of their own.
                if (!Hide)
                {
                    if (Text.Trim().Length > 0)
                    {
                        writer.Write(Text);
                    }
                }
                if (_ClearFlag)
                {
                    ClearText();
                }
                base.RenderContents(writer);
            }
            catch (Exception e)
            {
                // A failure writes ErrorNotice in place of the feed and keeps the full exception
                // text in _Error.
                writer.Write(ErrorNotice);
                _Error = e.ToString();
            }
        }
        #endregion Overrides

        #region Helpers
        private string SetPageIndex(int pageIndex)
        {
            // Builds the hidden input that the client functions read back as __ecmcurrentpage. Its
            // value comes from the pageindex field.
            string controlPageIndex = "<input type=\"hidden\" id=\"" + this.ClientID + "_pageindex\" value=\"" + pageindex + "\" />";
            return controlPageIndex;
        }

        //To strip the closing </p> and <p> tag when activity contains <br> tag and a new line character "\n".
        private string StripParaTag(string messageText)
        {
            // Replaces every <p> or </p> tag, in any case, with a space; for example "<p>Hi</p>"
            // becomes " Hi ", which the share path trims.
            Regex reEx = new Regex(@"</?p>", RegexOptions.IgnoreCase);
            return reEx.Replace(messageText, " ");
        }

        protected void OnActivityShared()
        {
            // Raises ActivityShared with empty arguments when any handler is attached.
            if (ActivityShared != null)
            {
                ActivityShared(this, new EventArgs());
            }
        }

        public string GetCallbackResult()
        {
            // Any recorded error text comes before the rendered result.
            return _Error + _callbackresult;
        }

        public void RaiseCallbackEvent(string eventArgs)
        {
            // Each callback starts from an empty result. Feed page and activity IDs are read next;
            // Convert yields 0 for a missing value and throws on non-numeric text.
            _callbackresult = "";
            string postData = string.Empty;
            PostBackData = new NameValueCollection();
            PostBackData = HttpUtility.ParseQueryString(eventArgs);
            _currentPage = Convert.ToInt32(PostBackData["__ecmcurrentpage"]);
            // Both page fields take the requested page, and _ExecuteFillOnCallBack makes the later
            // Fill rebuild.
            pageindex = _currentPage;
            _ExecuteFillOnCallBack = true;
            _activityId = Convert.ToInt64(PostBackData["__ecmid"]);

            // Comment text is present only for addcomment; other actions leave postData empty.
            if (PostBackData["commentText" + this.ClientID] != null)
            {
                postData = PostBackData["commentText" + this.ClientID];
            }

            // Runs of spaces collapse to one and the ends are trimmed, then a space after a line
            // feed is dropped. Example: "a   b \n  c" becomes "a b \n c" and then "a b \nc".
            Regex re = new Regex(@"\x20+");
            postData = re.Replace(postData, " ").Trim();
            postData = postData.Replace("\n ", "\n");
            // Firefox requests collapse repeated line feeds; other browsers collapse repeated CRLF
            // pairs, so "x\r\n\r\ny" becomes "x\r\ny".
            if (HttpContext.Current.Request.Browser.Type.ToLower().IndexOf("firefox") != -1)
            {
                Regex ns = new Regex(@"(\n)+");
                postData = ns.Replace(postData, "\n");
            }
            else
            {
                Regex ns = new Regex(@"(\r\n)+");
                postData = ns.Replace(postData, "\r\n");
            }
            // HTML is removed from the comment before it can be saved.
            postData = EkFunctions.RemoveHTML(postData);
            ActivityCommentCriteria criteria = new ActivityCommentCriteria();
            PagingInfo paging = new PagingInfo();
            // The action key carries ClientID, so each instance reacts only to its own callbacks.
            string action = PostBackData["__ecmmsgaction" + this.ClientID];
            switch (action)
            {
                // Sharing reposts the activity's message, with paragraph tags stripped and
                // trimmed, as a new micro message by the current user, then raises ActivityShared.
                case "shareactivity":
                    ActivityData activity = Connection.GetActivity(_activityId);
                    MicroMessageData micro = new MicroMessageData();
                    activity.Message = StripParaTag(activity.Message.ToString());
                    micro.MessageText = activity.Message.Trim();
                    micro.UserId = Connection.api.UserId;
                    Connection.AddMicroMessage(micro);
                    shareSuccess = true;                    
                    hdnPageIndex = SetPageIndex(pageindex);
                    this.OnActivityShared();
                    break;
                // Opening comments loads the first batch of CommentsToShow comments for the
                // activity.
                case "commentactivity":
                    showActivityCommentBox = true;
                    paging.RecordsPerPage = this.CommentsToShow;
                    criteria.AddFilter(ActivityCommentProperty.ActivityId, CriteriaFilterOperator.EqualTo, this._activityId);
                    criteria.PagingInfo = paging;
                    _commentList = Connection.GetActivityCommentList(criteria);
                    hdnPageIndex = SetPageIndex(pageindex);
                    break;
                // After adding, numberOfViews times CommentsToShow comments are reloaded to keep
                // the expanded view; for example, 2 views times 5 gives 10.
                case "addcomment":
                    ActivityCommentData comment = new ActivityCommentData();                    
                    numberOfViews = Convert.ToInt32(PostBackData["__noofviews"]);
                    paging.RecordsPerPage = numberOfViews * this.CommentsToShow;
                    criteria.AddFilter(ActivityCommentProperty.ActivityId, CriteriaFilterOperator.EqualTo, this._activityId);
                    criteria.PagingInfo = paging;
                    comment.ActivityId = _activityId;
                    comment.Comment = postData;
                    Connection.AddComment(comment);
                    _commentList = Connection.GetActivityCommentList(criteria);
                    showActivityCommentBox = true;
                    hdnPageIndex = SetPageIndex(pageindex);
                    break;
                // Deletion and reload happen only when a comment ID was sent, but the delete and
                // show flags are set either way.
                case "deletecomment":
                    if (PostBackData["__commentid"] != null)
                    {
                        long _activityCommentId = Convert.ToInt64(PostBackData["__commentid"]);
                        Connection.DeleteActivityComment(_activityCommentId);
                        numberOfViews = Convert.ToInt32(PostBackData["__noofviews"]);
                        paging.RecordsPerPage = numberOfViews * this.CommentsToShow;
                        ActivityCommentCriteria _Criteria = new ActivityCommentCriteria();
                        _Criteria.AddFilter(ActivityCommentProperty.ActivityId, CriteriaFilterOperator.EqualTo, this._activityId);
                        _Criteria.PagingInfo = paging;
                        _commentList = Connection.GetActivityCommentList(_Criteria);
                    }
                    _isDeletingComment = true;
                    showActivityCommentBox = true;
                    hdnPageIndex = SetPageIndex(pageindex);
                    break;
                // The batch count is increased before fetching, so a client at 1 view with
                // CommentsToShow 5 receives 10 comments.
                case "showmorecomments":
                    numberOfViews = Convert.ToInt32(PostBackData["__noofviews"]);
                    numberOfViews = numberOfViews + 1;
                    paging.RecordsPerPage = numberOfViews * this.CommentsToShow;
                    criteria.AddFilter(ActivityCommentProperty.ActivityId, CriteriaFilterOperator.EqualTo, this._activityId);
                    criteria.PagingInfo = paging;
                    _commentList = Connection.GetActivityCommentList(criteria);
                    showActivityCommentBox = true;
                    hdnPageIndex = SetPageIndex(pageindex);
                    break;
                default:
                    hdnPageIndex = SetPageIndex(pageindex);
                    break;
            }
            // The switch's page input is replaced here with the same id and value, ending without
            // the self-closing slash.
            hdnPageIndex = "<input type=\"hidden\" id=\"" + this.ClientID + "_pageindex\" value=\"" + pageindex + "\">";
            // The forced Fill reads and renders the requested page using the state set above.
            Fill();
            // When the requested page comes back empty, for example after its last item
            // disappears, the arguments are rewritten to the previous page. If pageindex is above
            // 1, the list and Text are cleared so the next Fill queries and renders page 2 instead
            // of 3.
            if (_ActivityData.Count < 1)
            {
                eventArgs = eventArgs.Replace("__ecmcurrentpage=" + Convert.ToString(_currentPage), "__ecmcurrentpage=" + Convert.ToString(_currentPage - 1));
                PostBackData = HttpUtility.ParseQueryString(eventArgs);
                if (pageindex > 1)
                {
                    pageindex--;
                    _currentPage--;
                    this._ActivityData = null;
                    Text = "";
                    Fill();
                }
            }
            // The client receives the URL-encoded markup followed by the encoded hidden page
            // input. callbackwrap is cleared after the result is set.
            _callbackresult = Markup.UrlEncode(Text) + Markup.UrlEncode(hdnPageIndex);
            callbackwrap = false;
        }

        
        #endregion Helpers
    }
}
