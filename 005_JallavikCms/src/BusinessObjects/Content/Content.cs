/*
 * Manages CMS content items at the business layer. It creates, saves, updates, moves, copies and
 * deletes content, drives check-out, check-in, submission, approval and decline, and reads content
 * lists, history and revisions. Most writes go through a lazily created EkContent object and most
 * reads through a lazily created ContentDal, both bound to the request information given at
 * construction. Add, Update and Save first validate the data object, including that its folder
 * exists, then pass values to the lower layer as VB Collection name/value bags. Update wraps
 * SaveContent in check-out and check-in, then submits either to an inherited advanced workflow or
 * to standard publication. Privacy and approver settings are applied after add and update only for
 * administrators when permission inheritance is off, and ContentCriteria list reads expire
 * past-due items and query again.
 */
using System;
using Microsoft.VisualBasic;
using System.Collections.Generic;
using System.Linq;
using System.Web;
using System.IO;
using Jallavik.Cms.Common;
using Jallavik.Cms.Interfaces.Context;
using Jallavik.Cms;
using Jallavik.Cms.Content;
using Jallavik.Cms.Instrumentation;
using Jallavik.Cms.DataIO;
using Jallavik.Cms.Settings;
using Jallavik.Cms.Core;
using System.Data.SqlClient;
using Jallavik.Cms.Extensibility;
using System.Text;
using Jallavik.Cms.Core.Content;
using Jallavik.Cms.BusinessObjects.Organization;
using Jallavik.Cms.BusinessObjects.Settings;

namespace Jallavik.Cms.BusinessObjects.Content
{
    /// <summary>
    /// Implements IContentManager on top of CmsBusinessObject. Its own state is only the three
    /// lazily built data objects and the cached strategy list, so one instance stays tied to the
    /// request information it was created with.
    /// </summary>
    public class Content : CmsBusinessObject, IContentManager
    {
        #region Private Members

        /// <summary>
        /// Cached read-side data object; created on first use by CmsContentDal and reused for the
        /// life of this instance.
        /// </summary>
        private Jallavik.Cms.Core.Content.DataIO.ContentDal _dalInstance;
        /// <summary>
        /// Cached content engine used for adds, saves, check-out/in, submission, approval and
        /// expiry; created on first use by EkContentInstance.
        /// </summary>
        private Jallavik.Cms.Content.EkContent _ekContentInstance;
        /// <summary>
        /// Cached localization data object, used by GetItem to resolve which language row to read.
        /// </summary>
        private Jallavik.Cms.DataIO.LocaleDal _dalLocalization;

        #endregion

        #region Constructors
        /// <summary>
        /// Parameterless constructor reachable only from inside this class; an instance built this
        /// way has no request information passed in, so the lazy accessors below throw if
        /// RequestInformation stays null.
        /// </summary>
        private Content()
            : base()
        {
        }
        /// <summary>
        /// Normal entry point; every lazily created data object below is built from the request
        /// information passed here.
        /// </summary>
        public Content(EkRequestInformation requestInformation)
            : base(requestInformation)
        {
        }
        #endregion

        #region Auto-constructor Members

        /// <summary>
        /// Lazy accessor: builds the ContentDal once and returns the same one afterwards. It throws
        /// InvalidObjectException instead of building a data object without request information.
        /// </summary>
        private Jallavik.Cms.Core.Content.DataIO.ContentDal CmsContentDal
        {
            get
            {
                if (_dalInstance == null)
                {
                    if (RequestInformation == null)
                    {
                        throw new InvalidObjectException("RequestInformation property must be set before using class.");
                    }
                    _dalInstance = new Jallavik.Cms.Core.Content.DataIO.ContentDal(RequestInformation);
                }
                return _dalInstance;
            }
        }

        /// <summary>
        /// Same lazy pattern as CmsContentDal, for the EkContent engine. Callers also read
        /// EkContentInstance.RequestInformation for language and user id when starting workflows.
        /// </summary>
        private Jallavik.Cms.Content.EkContent EkContentInstance
        {
            get
            {
                if (_ekContentInstance == null)
                {
                    if (RequestInformation == null)
                    {
                        throw new InvalidObjectException("RequestInformation property must be set before using class.");
                    }
                    _ekContentInstance = new Jallavik.Cms.Content.EkContent(RequestInformation);
                }
                return _ekContentInstance;
            }
        }


        /// <summary>
        /// Same lazy pattern, for the LocaleDal used by GetItem.
        /// </summary>
        private Jallavik.Cms.DataIO.LocaleDal CmsLocalizationDal
        {
            get
            {
                if (_dalLocalization == null)
                {
                    if (RequestInformation == null)
                    {
                        throw new InvalidObjectException("RequestInformation property must be set before using class.");
                    }
                    _dalLocalization = new Jallavik.Cms.DataIO.LocaleDal(RequestInformation);
                }
                return _dalLocalization;
            }
        }


        #endregion

        #region Add

        /// <summary>
        /// Creates a content item and returns the same object with its Id set to the new id. Steps,
        /// in order: validate, check the type, default type, language and searchability, build the
        /// metadata XML, call AddContent with one of two add actions, optionally submit to an
        /// advanced workflow, apply privacy settings, then overwrite the creation and modification
        /// dates if the caller gave them.
        /// </summary>
        public ContentData Add(ContentData contentData)
        {
            Log.WriteStartMethod();
            // Runs before the try block, so a null object or a folder id that does not resolve
            // throws here before any folder lookup or write.
            ValidateDataObject(contentData);
            try
            {
                FolderManager folderManager = new FolderManager(RequestInformation);
                // The folder record drives several defaults below: allowed metadata ids,
                // searchability, and whether alias or category is required.
                FolderData folderData = folderManager.GetItem(contentData.FolderId, true);

                // A VB Collection keyed by name. The three values stored here are read back by key
                // and converted to long when AddContent is called.
                Collection tempParams = new Collection();

                // Only ContType values 0, 1 and 2 pass; for example 3 or -1 throws before anything
                // is written. The check runs before 0 is turned into 1 below.
                if ((contentData.ContType < 0) || (contentData.ContType > 2))
                {
                    throw new Exception(GetMessage("Only Type of Content"));
                }

                // A positive caller-supplied Id is passed through to AddContent; zero or negative
                // is sent as 0.
                if (contentData.Id > 0)
                {
                    tempParams.Add(contentData.Id, "ContentID", null, null);
                }
                else
                {
                    tempParams.Add(0, "ContentID", null, null);
                }

                // Type 0 is treated as unset and becomes 1, so AddContent only ever receives 1 or
                // 2 from this method.
                if (contentData.ContType == 0)
                {
                    contentData.ContType = 1;
                }


                // Without an XML configuration, xmlID is sent as -1. This differs from TemplateID
                // below, which falls back to 0.
                if (contentData.XmlConfiguration != null)
                {
                    tempParams.Add(contentData.XmlConfiguration.Id, "xmlID", null, null);
                }
                else
                {
                    tempParams.Add(-1, "xmlID", null, null);
                }

                // A template is sent only when it exists and has a positive id; otherwise 0.
                if ((contentData.TemplateConfiguration != null) && (contentData.TemplateConfiguration.Id > 0))
                {
                    tempParams.Add(contentData.TemplateConfiguration.Id, "TemplateID", null, null);
                }
                else
                {
                    tempParams.Add(0, "TemplateID", null, null);
                }

                // An unset language (0) takes the request's current content language. A set
                // language is also replaced by the current one whenever the request's default and
                // current languages differ. For example, LanguageId 7 with default 5 and current 9
                // becomes 9, while LanguageId 7 with default and current both 5 stays 7.
                if (contentData.LanguageId == 0)
                {
                    contentData.LanguageId = RequestInformation.ContentLanguage;
                }
                else if (RequestInformation.DefaultContentLanguage != RequestInformation.ContentLanguage)
                {
                    contentData.LanguageId = RequestInformation.ContentLanguage;
                }

                // Stays empty when MetaData is null, so AddContent then receives an empty metadata
                // string.
                StringBuilder contentMetaDataStringBuilder = new StringBuilder();
                // Validate that all meta values are in the folder being used.
                if (contentData.MetaData != null)
                {
                    // Any non-null MetaData, even an empty array, requires the folder to define
                    // metadata; otherwise the add fails here.
                    if ((folderData.FolderMetadata == null) || (folderData.FolderMetadata.Length == 0))
                    {
                        throw new Exception("Folder: " + folderData.Id + " has no associated metadata.");
                    }
                }
                // Builds the XML fragment passed to AddContent. For example, entries {Id 3, Text
                // "a"} and {Id 8, Text "b"} give <metadata><meta id="3">a</meta><meta
                // id="8">b</meta></metadata>. An empty array gives just <metadata></metadata>.
                if (contentData.MetaData != null)
                {
                    contentMetaDataStringBuilder.Append("<metadata>");
                    foreach (ContentMetaData meta in contentData.MetaData)
                    {
                        // Each supplied metadata id must be one of the folder's metadata ids; the
                        // first id that is not throws, and nothing has been written at that point.
                        if (folderData.FolderMetadata.FirstOrDefault(x => x.Id == meta.Id) != null)
                        {
                            contentMetaDataStringBuilder.AppendFormat("<meta id=\"{0}\">{1}</meta>", meta.Id, meta.Text);
                        }
                        else
                        {
                            throw new Exception(@"Folder: " + folderData.Id + " does not have the associated meta data id of: " + meta.Id);
                        }
                    }
                    contentMetaDataStringBuilder.Append("</metadata>");
                }

                // The title is HTML-encoded only when it contains an apostrophe; titles without
                // one are passed as given.
                if (contentData.Title.IndexOf("'") != -1)
                {
                    contentData.Title = HttpUtility.HtmlEncode(contentData.Title);
                }

                // Searchability left null inherits the folder's setting, which makes the (bool)
                // cast in the AddContent calls below valid.
                if (!contentData.IsSearchable.HasValue)
                {
                    contentData.IsSearchable = folderData.IscontentSearchable;
                }

                // The two branches differ only in the add action passed to AddContent
                // (DesignChange here, New in the else branch), and only the else branch goes on to
                // an advanced workflow submission.
                if (folderData.AliasRequired || folderData.IsCategoryRequired)
                {
                    // Positional call to the engine. ContentID, xmlID and TemplateID are read back
                    // out of tempParams by key, and the returned id replaces contentData.Id.
                    contentData.Id = EkContentInstance.AddContent(
                        "",
                        "",
                        "",
                        "",
                        contentData.Title,
                        contentData.Comment,
                        contentData.Html,
                        "",
                        contentData.Teaser,
                        contentData.LanguageId.ToString(),
                        contentData.FolderId,
                        contentData.GoLiveDate,
                        contentData.ExpireDate,
                        contentMetaDataStringBuilder.ToString(),
                        Convert.ToInt64(tempParams["ContentID"]),
                        Convert.ToInt64(tempParams["xmlID"]),
                        Convert.ToInt64(tempParams["TemplateID"]),
                        (EkEnumeration.CMSContentType)contentData.ContType,
                        contentData.SubType,
                        contentData.ManualAlias,
                        Jallavik.Cms.Common.EkEnumeration.ContentAddAction.DesignChange,
                        true,
                        (bool)contentData.IsSearchable,
                        false,
                        contentData.EndDateAction,
                        contentData.Image,
                        contentData.ExternalTypeId);
                }
                else
                {
                    // Same arguments as the branch above, but with the New add action.
                    contentData.Id = EkContentInstance.AddContent(
                        "",
                        "",
                        "",
                        "",
                        contentData.Title,
                        contentData.Comment,
                        contentData.Html,
                        "",
                        contentData.Teaser,
                        contentData.LanguageId.ToString(),
                        contentData.FolderId,
                        contentData.GoLiveDate,
                        contentData.ExpireDate,
                        contentMetaDataStringBuilder.ToString(),
                        Convert.ToInt64(tempParams["ContentID"]),
                        Convert.ToInt64(tempParams["xmlID"]),
                        Convert.ToInt64(tempParams["TemplateID"]),
                        (EkEnumeration.CMSContentType)contentData.ContType,
                        contentData.SubType,
                        contentData.ManualAlias,
                        Jallavik.Cms.Common.EkEnumeration.ContentAddAction.New,
                        true,
                        (bool)contentData.IsSearchable,
                        false,
                        contentData.EndDateAction,
                        contentData.Image,
                        contentData.ExternalTypeId);

                    // Looks up a workflow definition inherited by the new item's folder, using the
                    // request's current content language, not contentData.LanguageId.
                    long workflowDefinitionId = GetAdvancedWorkflowDefinitionId(contentData.Id, contentData.FolderId, EkContentInstance.RequestInformation.ContentLanguage, EkContentInstance.RequestInformation);

                    // Zero or a negative value means no advanced workflow applies, and the new
                    // item is not submitted here.
                    if (workflowDefinitionId > 0)
                    {
                        // Submits straight into the advanced workflow with the "Approved"
                        // transition, and the current user as approver. IsAssetUpdate is set here
                        // but not in the matching call in Update.
                        Jallavik.Cms.ContentWorkflow.ContentWorkflowManager.Submit(new Dictionary<string, object>
                                {
                                    {"WorkflowDefinitionId", workflowDefinitionId},
                                    {"ContentId", contentData.Id},    
                                    {"FolderId", contentData.FolderId},    
                                    {"Comment", "Submit"},
                                    {"LanguageId", EkContentInstance.RequestInformation.ContentLanguage},
                                    {"RequestInformation", EkContentInstance.RequestInformation},
                                    {"ApproverId", EkContentInstance.RequestInformation.UserId},
                                    {"TransitionName", "Approved"},
                                    {"IsAssetUpdate", true}
                                }
                            );
                    }
                }

                // Runs on both branches, after the item has an id; it changes nothing unless the
                // user is an administrator and inheritance is turned off on the data object.
                EnableContentPrivacySettings(contentData);

                // Replace the date with the one passed in
                if ((contentData.DateCreated != DateTime.MinValue) || (contentData.DateModified != DateTime.MinValue))
                {
                    // Creation and modification dates are overwritten only when at least one was
                    // supplied (not DateTime.MinValue) and the add produced a positive id.
                    if (contentData.Id > 0)
                    {
                        EkContentInstance.UpdateContentDate(contentData);
                    }
                }

                // Returns the caller's own object, now carrying the new Id and any defaults filled
                // in above.
                return (contentData);
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        #endregion

        #region Update

        /// <summary>
        /// Edits an existing item. It checks the item out, saves it through SaveContent, checks it
        /// back in, then submits it. Submission goes through the advanced workflow when one is
        /// inherited, otherwise through standard publication. Privacy settings are applied last.
        /// </summary>
        public ContentData Update(ContentData contentData)
        {
            Log.WriteStartMethod();
            ValidateDataObject(contentData);

            try
            {
                // Searchability left null takes the folder's setting before it is passed to the
                // check-out call.
                if (!contentData.IsSearchable.HasValue)
                {
                    FolderManager folderManager = new FolderManager();
                    contentData.IsSearchable = folderManager.GetItem(contentData.FolderId, false).IscontentSearchable;
                }

                // Checks the item out, passing searchability as 0 or 1. Saving below assumes the
                // item is checked out to the current user.
                EkContentInstance.CheckContentOutv2_0(contentData.Id, Convert.ToInt16(contentData.IsSearchable));

                // Also writes contentData.Id back if it was 0, in which case SaveContent creates
                // the item first.
                SaveContent(contentData);
                // Check-in must follow the save; submitting below acts on the checked-in version.
                EkContentInstance.CheckIn(contentData.Id, "");

                // Same lookup as in Add: current request language and the item's folder.
                long workflowDefinitionId = GetAdvancedWorkflowDefinitionId(contentData.Id, contentData.FolderId, EkContentInstance.RequestInformation.ContentLanguage, EkContentInstance.RequestInformation);

                if (workflowDefinitionId > 0)
                {
                    // Same workflow submission as in Add, with the "Approved" transition, but
                    // without the IsAssetUpdate entry.
                    Jallavik.Cms.ContentWorkflow.ContentWorkflowManager.Submit(new Dictionary<string, object>
                            {
                                {"WorkflowDefinitionId", workflowDefinitionId},
                                {"ContentId", contentData.Id},    
                                {"FolderId", contentData.FolderId},    
                                {"Comment", "Submit"},
                                {"LanguageId", EkContentInstance.RequestInformation.ContentLanguage},
                                {"RequestInformation", EkContentInstance.RequestInformation},
                                {"ApproverId", EkContentInstance.RequestInformation.UserId},
                                {"TransitionName", "Approved"}
                            }
                        );
                }
                else
                {
                    // Without an advanced workflow, the item goes through the engine's standard
                    // submit-for-publication step.
                    EkContentInstance.SubmitForPublicationv2_0(contentData.Id, contentData.FolderId, "");
                }

                // Applied after submission so that, when an approver is set, SetApprovalChain can
                // submit and approve again with the new approver in place.
                EnableContentPrivacySettings(contentData);

                return (contentData);
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        #endregion

        #region Save

        /// <summary>
        /// Saves the item's fields through SaveContent without check-out, check-in or submission,
        /// so the saved version is left as the engine stores it. A zero Id creates the item.
        /// </summary>
        public ContentData Save(ContentData contentData)
        {
            Log.WriteStartMethod();
            ValidateDataObject(contentData);
            try
            {
                if (!contentData.IsSearchable.HasValue)
                {
                    FolderManager folderManager = new FolderManager();
                    contentData.IsSearchable = folderManager.GetItem(contentData.FolderId, false).IscontentSearchable;
                }
                // May assign a new Id to contentData when it was 0.
                SaveContent(contentData);

                return (contentData);
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }
        #endregion

        #region Get
        /// <summary>
        /// Asks the data layer whether private content matches the criteria. Preview mode uses the
        /// preview query and needs a logged-in user.
        /// </summary>
        public bool DoesPrivateContentExist(Criteria<ContentProperty> criteria)
        {
            bool doesPrivateContentExist = false;
            Log.WriteStartMethod();

            try
            {
                // The same preview-mode rule appears in every GetList overload: user id 0 or below
                // throws a permission error, and otherwise the preview query is used.
                if (this.RequestInformation.PreviewMode)
                {
                    if (this.RequestInformation.UserId <= 0)
                    {
                        throw (new CmsException(GetMessage("com: user does not have permission")));
                    }
                    doesPrivateContentExist = this.CmsContentDal.DoesPrivateContentExistPreviewList(criteria);
                }
                else
                {
                    doesPrivateContentExist = this.CmsContentDal.DoesPrivateContentExist(criteria);
                }
            }
            finally
            {
                Log.WriteEndMethod();
            }
            return doesPrivateContentExist;
        }

        #endregion

        /// <summary>
        /// Applies privacy and approver settings after an add or update, but only when the current
        /// user passes one of the two admin checks and the data object says permissions are not
        /// inherited. In that case it breaks inheritance, sets the item private or public, then
        /// rebuilds the approval chain.
        /// </summary>
        private void EnableContentPrivacySettings(ContentData contentData)
        {
            // Either the user passes the "IsAdmin" permission check for this item, or the
            // content's UserId is in the folder-admin role for it.
            if (EkContentInstance.IsAllowed(contentData.Id, 0, "users", "IsAdmin", 0) || (EkContentInstance.IsARoleMemberForContent((long)EkEnumeration.CmsRoleIds.AdminFolderUsers, contentData.Id, contentData.UserId, false)))
            {
                // When permissions are inherited, nothing in this method runs, including the
                // approver chain.
                if (contentData.IsPermissionsInherited == false)
                {
                    Collection parameters = new Collection();

                    // Disable inheritance on this node
                    parameters = new Collection();
                    // ItemID is passed as a long here, while the private-setting calls below get
                    // it as a string.
                    parameters.Add(contentData.Id, "ItemID", null, null);
                    parameters.Add("content", "RequestType", null, null);

                    // Inheritance is disabled first, so the private flag set next belongs to this
                    // item rather than to its parent.
                    Content.DisableItemInheritancev2_0(parameters);

                    parameters = new Collection();
                    // A fresh Collection is built, because VB Collection keys cannot be added
                    // twice.
                    parameters.Add(contentData.Id.ToString(), "ItemID", null, null);
                    parameters.Add("content", "RequestType", null, null);

                    // IsPrivate false clears the private setting on the item, and true sets it.
                    if (contentData.IsPrivate == false)
                    {
                        EkContentInstance.DisableItemPrivateSettingv2_0(parameters);
                    }
                    else
                    {
                        EkContentInstance.EnableItemPrivateSettingv2_0(parameters);
                    }

                    // Only reached for admins with inheritance off, so approver assignment follows
                    // the same gate as privacy.
                    SetApprovalChain(contentData);
                }
            }
        }

        /// <summary>
        /// Returns the workflow definition id the item inherits for the given language. Every
        /// caller treats a value above zero as "use advanced workflow" and anything else as "use
        /// the standard engine path".
        /// </summary>
        private long GetAdvancedWorkflowDefinitionId(long contentId, long folderId, int languageId, EkRequestInformation requestInfo)
        {
            BusinessObjects.ContentWorkflow.ContentWorkflowUtilities contentWorkflowUtility = new BusinessObjects.ContentWorkflow.ContentWorkflowUtilities(requestInfo);
            return contentWorkflowUtility.GetInheritedWorkflowDefinitionId(contentId, folderId, languageId);
        }

        /// <summary>
        /// Makes the named Approver the item's only approver. It gives that user full permissions
        /// on the item if they have none, removes every other approval entry, adds theirs if
        /// missing, stores the approval method, and then submits and approves so the approver
        /// receives the task.
        /// </summary>
        private void SetApprovalChain(ContentData contentData)
        {
            Collection user = new Collection();
            Collection parameters = new Collection();
            bool addToUserPermissions = true;

            // An empty Approver string leaves the approval chain unchanged.
            if (contentData.Approver != string.Empty)
            {
                user = User.GetUserByUsername(contentData.Approver);
                // Continues only when the username resolves and the user's MemberShipUser field
                // reads "0"; any other user record is ignored.
                if (user.Count > 0 && user["MemberShipUser"].ToString() == "0")
                {
                    // The parameter bag is shared by the approval lookup, the add and the
                    // approval-method update below; FolderID and UserGroupID are sent empty, so
                    // the approval is per user on this content.
                    parameters.Add("", "FolderID", null, null);
                    parameters.Add(contentData.Id, "ContentID", null, null);
                    parameters.Add("content", "RequestType", null, null);
                    parameters.Add(contentData.Id, "ItemID", null, null);
                    parameters.Add(user["UserID"], "UserID", null, null);
                    parameters.Add("", "UserGroupID", null, null);
                    parameters.Add(contentData.ApprovalMethod, "ApprovalMethod", null, null);

                    //Check if this user is in user permissions, if not then add 
                    PermissionCriteria criteria = new PermissionCriteria();
                    // Looks for an existing permission row for this user on this item (ParentId is
                    // the content id).
                    criteria.AddFilter(PermissionProperty.ParentId, CriteriaFilterOperator.EqualTo, contentData.Id);
                    criteria.AddFilter(PermissionProperty.UserId, CriteriaFilterOperator.EqualTo, user["UserID"]);

                    List<UserPermissionData> userPermission = ObjectFactory.GetPermissionManager(this.RequestInformation).GetList(criteria);
                    // A null or empty result counts as no permission, and the user is then given
                    // add, edit, delete, restore, library and traverse rights directly on the
                    // item, not inherited.
                    if (userPermission == null || userPermission.Count == 0)
                    {
                        UserPermissionData inputObject = new UserPermissionData();
                        inputObject.CanAdd = true;
                        inputObject.CanEdit = true;
                        inputObject.CanDelete = true;
                        inputObject.CanRestore = true;
                        inputObject.CanAddToFileLib = true;
                        inputObject.CanAddToHyperlinkLib = true;
                        inputObject.CanAddToImageLib = true;
                        inputObject.CanTraverseFolders = true;
                        inputObject.ContentId = contentData.Id;
                        // The user id comes from the Collection as an object and is parsed through
                        // its string form.
                        inputObject.UserId = long.Parse(user["UserID"].ToString());
                        inputObject.IsInherited = false;
                        Content.AddPermission(inputObject);
                    }

                    // Each entry is itself a Collection with at least ContentID and UserID keys.
                    Collection itemApprovals = Content.GetItemApprovalsv2_0(parameters);
                    foreach (Collection dr in itemApprovals)
                    {
                        // The entry for this content and this user is kept, which also prevents a
                        // duplicate add below; every other entry is deleted. For example, entries
                        // for users 4 and 9 with approver 9 delete user 4's entry and keep 9's.
                        if (long.Parse(dr["ContentID"].ToString()) == contentData.Id && dr["UserID"].ToString() == user["UserID"].ToString())
                        {
                            addToUserPermissions = false;
                            continue;
                        }
                        //Remove the other item approvals, so there will always be only one approver
                        Content.DeleteItemApprovalv2_0(dr);
                    }
                    // Adds the approval when this user had no entry, for example on the first run
                    // for this item.
                    if (addToUserPermissions || itemApprovals.Count == 0)
                    {
                        Content.AddItemApprovalv2_0(parameters);
                    }
                    // Stores ApprovalMethod from the parameter bag whether or not an entry was
                    // added.
                    Content.UpdateContentApprovalMethod(parameters);

                    //Submit and Approve the content so that the user (set as Approver) gets the task
                    Content.SubmitForPublicationv2_0(contentData.Id, contentData.FolderId, "");
                    // Approves only if the submit left the item in status "S", so an item the
                    // submit has already moved out of "S" is not approved a second time.
                    if ((((ContentData)Content.GetContentState(contentData.Id))).Status == "S")
                    {
                        Content.Approvev2_0(contentData.Id, "");
                    }
                }
            }
        }

        /// <summary>
        /// Writes an item's fields through the engine's SaveContentv2_0. Editable values come from
        /// the caller's object, and the remaining values come from the stored item. If the Id is 0,
        /// the item is created first and the new Id is written back to contentData. Errors are
        /// logged and rethrown.
        /// </summary>
        private void SaveContent(ContentData contentData)
        {
            Collection saveParameters = new Collection();
            ContentData contentToSave = new ContentData();

            try
            {
                // These keys carry the editable fields from the caller's object. VB Collection
                // keys are case-insensitive and must be unique, which shapes the removals further
                // down.
                saveParameters.Add(contentData.StyleSheet, "StyleSheet", null, null);
                saveParameters.Add(contentData.Teaser, "ContentTeaser", null, null);
                saveParameters.Add(contentData.AssetData, "AssetData", null, null);
                saveParameters.Add(contentData.Comment, "Comment", null, null);
                saveParameters.Add(contentData.GoLiveDate, "GoLive", null, null);
                saveParameters.Add(contentData.Html, "ContentHtml", null, null);
                saveParameters.Add(contentData.LastEditDate, "LastEditDate", null, null);
                saveParameters.Add(contentData.ExpireDate, "EndDate", null, null);
                saveParameters.Add(contentData.EndDateAction, "EndDateAction", null, null);
                // The caller's Quicklink is sent as ManualAlias, while the stored item's Quicklink
                // goes in later under its own key.
                saveParameters.Add(contentData.Quicklink, "ManualAlias", null, null);
                // The body HTML is sent a second time as SearchText.
                saveParameters.Add(contentData.Html, "SearchText", null, null);
                saveParameters.Add(contentData.Title, "ContentTitle", null, null);
                saveParameters.Add(contentData.Image, "Image", null, null);
                saveParameters.Add(contentData.ImageThumbnail, "ImageThumbnail", null, null);
                saveParameters.Add(contentData.ContType, "ContentType", null, null);
                saveParameters.Add(contentData.ExternalTypeId, "ExternalTypeId", null, null);

                // Swf Asset
                if (contentData.AssetData.MimeType == "application/x-shockwave-flash")
                {
                    // MediaAsset is true only for the Flash MIME type. AssetData is read here for
                    // every type, not only for assets.
                    saveParameters.Add(true, "MediaAsset", null, null);
                }
                else
                {
                    saveParameters.Add(false, "MediaAsset", null, null);
                }

                //Asset Specific
                if (EkConstants.IsAssetContentType(contentData.Type))
                {
                    // Asset fields are sent only for asset content types.
                    saveParameters.Add(contentData.AssetData.Id, "AssetID", null, null);
                    saveParameters.Add(contentData.AssetData.Version, "AssetVersion", null, null);
                    saveParameters.Add(contentData.AssetData.MimeType, "MimeType", null, null);
                    saveParameters.Add(contentData.AssetData.FileExtension, "FileExtension", null, null);
                    // The file name is the title plus the extension; for example, title "report"
                    // and extension "pdf" give "report.pdf".
                    saveParameters.Add(contentData.Title + "." + contentData.AssetData.FileExtension, "AssetFilename", null, null);
                }

                // A zero Id means the item does not exist yet: it is created from the bag built so
                // far, and then saved in full like any other item.
                if (contentData.Id == 0)
                {
                    saveParameters.Add(contentData.FolderId, "FolderID", null, null);
                    saveParameters.Add(true, "AddToQlink", null, null);
                    saveParameters.Add(contentData.IsSearchable, "IsSearchable", null, null);
                    saveParameters.Add(contentData.SubType.GetHashCode(), "ContentSubType", null, null);

                if (contentData.XmlConfiguration != null)
                {
                    // multiXmlID is sent only when an XML configuration is present.
                    saveParameters.Add(contentData.XmlConfiguration.Id, "multiXmlID", null, null);
                }

                    //Create new content
                    contentData.Id = EkContentInstance.AddNewContentv2_0(saveParameters);

                    // These keys are added again below from the stored item ("FolderId" matches
                    // "FolderID" case-insensitively). Adding a key twice to a VB Collection
                    // throws, so they must be removed first.
                    saveParameters.Remove("FolderID");
                    saveParameters.Remove("AddToQlink");
                    saveParameters.Remove("IsSearchable");

                }

                //We have to fetch current content so that we can get some properties (ie: AssetData) that we are not allowed to set but need default set
                contentToSave = EkContentInstance.GetContentById(contentData.Id);

                // From here the bag is filled from the stored copy read just above, so read-only
                // or server-held values such as MIME name, approver and dates go back unchanged.
                saveParameters.Add(contentToSave.AssetData.MimeName, "MimeName", null, null);
                saveParameters.Add(contentToSave.AssetData.ImageUrl, "ImageUrl", null, null);
                saveParameters.Add(contentToSave.MediaText, "MediaText", null, null);
                saveParameters.Add(contentToSave.Approver, "Approver", null, null);
                saveParameters.Add(contentToSave.ApprovalMethod, "ApprovalMethod", null, null);
                saveParameters.Add(contentToSave.DateCreated, "DateCreated", null, null);
                saveParameters.Add(contentToSave.DisplayDateCreated, "DisplayDateCreated", null, null);
                saveParameters.Add(contentToSave.DisplayEndDate, "DisplayEndDate", null, null);
                saveParameters.Add(contentToSave.DisplayGoLive, "DisplayGoLive", null, null);
                saveParameters.Add(contentToSave.DisplayLastEditDate, "DisplayLastEditDate", null, null);
                saveParameters.Add(contentToSave.EditorFirstName, "EditorFirstName", null, null);
                saveParameters.Add(contentToSave.EditorLastName, "EditorLastName", null, null);
                saveParameters.Add(contentToSave.FolderId, "FolderId", null, null);
                saveParameters.Add(contentToSave.FolderName, "FolderName", null, null);
                saveParameters.Add(contentToSave.HistoryId, "HistoryId", null, null);
                saveParameters.Add(contentToSave.HyperLink, "HyperLink", null, null);
                // The stored item's id becomes ContentID, which after a create is the id just
                // assigned.
                saveParameters.Add(contentToSave.Id, "ContentID", null, null);
                saveParameters.Add(contentToSave.InheritedFrom, "InheritedFrom", null, null);
                saveParameters.Add(contentToSave.IsInherited, "IsInherited", null, null);
                saveParameters.Add(contentToSave.IsMetaComplete, "IsMetaComplete", null, null);
                saveParameters.Add(contentToSave.IsPrivate, "IsPrivate", null, null);
                saveParameters.Add(contentToSave.IsPublished, "IsPublished", null, null);
                saveParameters.Add(contentToSave.IsSearchable, "IsSearchable", null, null);
                saveParameters.Add(contentToSave.IsXmlInherited, "IsXmlInherited", null, null);
                saveParameters.Add(contentToSave.LanguageDescription, "LanguageDescription", null, null);
                // The language sent is the stored one, so saving cannot change an item's language.
                saveParameters.Add(contentToSave.LanguageId, "ContentLanguage", null, null);
                saveParameters.Add(contentToSave.LegacyData, "LegacyData", null, null);
                saveParameters.Add(contentToSave.ManualAliasId, "ManualAliasId", null, null);

                if (contentData.MetaData != null)
                {
                    // Caller metadata, when given, replaces the stored metadata under the
                    // ContentMetadata key; see ConvertContentMetadataToCollection for the row
                    // layout.
                    saveParameters.Add(ConvertContentMetadataToCollection(contentData.MetaData, contentData.Id), "ContentMetadata", null, null);
                }
                else
                {
                    // Without caller metadata, the stored metadata is passed under a different
                    // key, MetaData.
                    saveParameters.Add(contentToSave.MetaData, "MetaData", null, null);
                }

                saveParameters.Add(contentToSave.Path, "Path", null, null);
                saveParameters.Add(contentToSave.Permissions, "Permissions", null, null);
                saveParameters.Add(contentToSave.Quicklink, "Quicklink", null, null);
                saveParameters.Add(contentToSave.Status, "ContentStatus", null, null);
                saveParameters.Add(contentToSave.TemplateConfiguration, "TemplateConfiguration", null, null);
                saveParameters.Add(contentToSave.Type, "Type", null, null);
                saveParameters.Add(contentToSave.Updates, "Updates", null, null);
                saveParameters.Add(contentToSave.XmlConfiguration, "XmlConfiguration", null, null);
                saveParameters.Add(contentToSave.XmlInheritedFrom, "XmlInheritedFrom", null, null);

                // One call writes the combined bag; no other write happens after a successful
                // create in this method.
                EkContentInstance.SaveContentv2_0(saveParameters);
            }
            catch (Exception ex)
            {
                // Logs and rethrows with the original stack trace, so callers such as Update stop
                // before check-in.
                EkException.LogException(ex);
                throw;
            }
        }

        #region Move
        /// <summary>
        /// Moves several items into one folder in a single engine call. Nothing moves if any
        /// existing item's folder type differs from the destination's; folder id 0 counts as a
        /// ContentServer folder on either side. A null or empty list does nothing.
        /// </summary>
        public void MoveContent(List<long> contentIds, long folderId)
        {
            Log.WriteStartMethod();
            try
            {
                string contents = string.Empty;
                if (contentIds != null && contentIds.Count > 0)
                {
                    // A destination folder that cannot be found throws before any item is checked.
                    if (Content.GetFolderById(folderId) == null)
                    {
                        throw new CmsException("Given folder id is invalid");
                    }

                    Jallavik.Cms.Common.EkEnumeration.FolderType toFolderType = Content.GetFolderType(folderId);

                    // Folder 0 is always treated as ContentServer, whatever GetFolderType returns
                    // for it.
                    if (folderId == 0)
                    {
                        toFolderType = EkEnumeration.FolderType.ContentServer;
                    }

                    // Sorts into a new list ascending, so the caller's list is left as it was; for
                    // example [7, 3] becomes [3, 7].
                    contentIds = contentIds.OrderBy(x => x).Select(x => x).ToList();
                    contentIds.ForEach(v =>
                    {
                        // Ids that do not resolve to content skip the type check but still stay in
                        // the list passed to the move call.
                        if (Content.GetContentById(v) != null)
                        {
                            EkEnumeration.FolderType srcFolderType = Content.GetFolderType(Content.GetFolderIdForContentId(v));

                            if (Content.GetContentById(v).FolderId == 0)
                            {
                                srcFolderType = EkEnumeration.FolderType.ContentServer;
                            }

                            if (srcFolderType != toFolderType)
                            {
                                contents += string.Concat(v, ",");
                            }
                        }
                    }
                    );
                    // Collected mismatches become one message; with 3 and 7 mismatched, contents
                    // is "3,7," and the message shows "3,7".
                    if (contents.Length > 0)
                    {
                        throw new Exception(string.Format("Some content({0}) folder type is not matched with destination folder type", contents.TrimEnd(',')));
                    }

                    // The engine takes the ids as one comma-separated string, such as "3,7".
                    string cids = string.Join(",", contentIds);

                    // The empty second argument is passed as is, and all ids move in one call.
                    Content.MoveContent(cids, "", folderId);
                }
            }
            finally
            {
                Log.WriteEndMethod();
            }
        } // MoveContent

        #endregion // Move
        #region Copy
        /// <summary>
        /// Copies one item into a folder in the given language, optionally publishing it, and
        /// returns the engine's result; a contentId of 0 or less returns 0 without any call.
        /// </summary>
        public long CopyContent(long contentId, long folderId, long languageId, bool isPublish)
        {
            Log.WriteStartMethod();
            try
            {
                long result = 0;
                // The folder existence and folder-type rules are the same as in MoveContent, but
                // here a mismatch throws for the single item.
                if (contentId > 0)
                {
                    if (Content.GetFolderById(folderId) == null)
                    {
                        throw new CmsException("Given folder id is invalid");
                    }

                    Jallavik.Cms.Common.EkEnumeration.FolderType toFolderType = Content.GetFolderType(folderId);


                    if (folderId == 0)
                    {
                        toFolderType = EkEnumeration.FolderType.ContentServer;
                    }
                    // If the id does not resolve, the type check is skipped and the copy is still
                    // attempted.
                    if (Content.GetContentById(contentId) != null)
                    {
                        EkEnumeration.FolderType srcFolderType = Content.GetFolderType(Content.GetFolderIdForContentId((contentId)));
                        if (Content.GetContentById(contentId).FolderId == 0)
                        {
                            srcFolderType = EkEnumeration.FolderType.ContentServer;
                        }
                        if (srcFolderType != toFolderType)
                        {
                            throw new Exception(string.Format("Content({0}) folder type is not matched with destination folder type", contentId.ToString()));
                        }
                    }

                    // The argument order differs from this method's own: content id, language,
                    // folder, publish.
                    result = Content.CopyContentByID(contentId, languageId, folderId, isPublish);
                }
                return result;
            }
            finally
            {
                Log.WriteEndMethod();
            }
        } // CopyContent
        #endregion // Copy
        #region Convert ContentMetadata Array To Collection
        /// <summary>
        /// Turns metadata entries into the row layout SaveContent passes as ContentMetadata. Each
        /// row is a four-slot array with slot 0 unset, slot 1 the metadata id, slot 2 the content
        /// id and slot 3 the text; rows are added unkeyed, in input order.
        /// </summary>
        public Collection ConvertContentMetadataToCollection(ContentMetaData[] contentmetadata, long contentId)
        {
            Collection retval = new Collection();
            for (var i = 0; i < contentmetadata.Length; i++)
            {
                // For example, entry {Id 3, Text "x"} for content 12 gives [null, 3, 12, "x"].
                object[] tempObject = new object[4];
                tempObject[1] = contentmetadata[i].Id;
                tempObject[2] = contentId;
                tempObject[3] = contentmetadata[i].Text;
                retval.Add(tempObject, null, null, null);
            }
            return retval;
        } // ConvertContentMetadataToCollection
        #endregion // Convert ContentMetadata Array To Collection
        #region Delete

        /// <summary>
        /// Deletes through the engine directly; the delete strategy hooks below are not called from
        /// here.
        /// </summary>
        public void Delete(long contentId)
        {
            Log.WriteStartMethod();
            try
            {
                EkContentInstance.DeleteContent(contentId);
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }
        #endregion

        #region Checkout
        /// <summary>
        /// Checks an item out to the current user. If it is currently in status "S", ownership is
        /// taken first so that the check-out can proceed.
        /// </summary>
        public void Checkout(long contentId)
        {
            Log.WriteStartMethod();
            try
            {
                ContentData contentData = this.GetItem(contentId);

                // A null result, or any other status, goes straight to check-out.
                if (contentData != null && contentData.Status == "S")
                {
                    EkContentInstance.TakeOwnership(contentId);
                }

                EkContentInstance.CheckContentOutv2_0(contentId);
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }
        #endregion

        #region CheckIn
        /// <summary>
        /// Checks the item in with an empty comment.
        /// </summary>
        public void CheckIn(long contentId)
        {
            Log.WriteStartMethod();
            try
            {
                EkContentInstance.CheckIn(contentId, "");
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }
        #endregion

        #region Submit
        /// <summary>
        /// Submits for publication through the standard engine path only, with no advanced workflow
        /// lookup, using the folder read from the stored item.
        /// </summary>
        public void Submit(long contentId)
        {
            Log.WriteStartMethod();
            try
            {
                ContentData content = this.GetItem(contentId);
                EkContentInstance.SubmitForPublicationv2_0(content.Id, content.FolderId, "");
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }
        #endregion

        #region Approve
        /// <summary>
        /// Approves through the item's inherited advanced workflow when there is one, and through
        /// the standard engine approval otherwise.
        /// </summary>
        public void Approve(long contentId)
        {
            Log.WriteStartMethod();
            try
            {
                ContentData content = this.GetItem(contentId);

                long advancedWorkflowDefinitionId = GetAdvancedWorkflowDefinitionId(
                    contentId,
                    content.FolderId,
                    EkContentInstance.RequestInformation.ContentLanguage,
                    EkContentInstance.RequestInformation);

                // Workflow approval uses the fixed comment "Approve" and the current request
                // information.
                if (advancedWorkflowDefinitionId > 0)
                {
                    Jallavik.Cms.ContentWorkflow.ContentWorkflowManager.Approve(new Dictionary<string, object>
                                {
                                    {"WorkflowDefinitionId", advancedWorkflowDefinitionId},
                                    {"ContentId", contentId},
                                    {"Comment", "Approve"},
                                    {"RequestInformation", EkContentInstance.RequestInformation}
                                }
                            );
                }
                else
                {
                    EkContentInstance.Approvev2_0(contentId, "");
                }

            }
            finally
            {
                Log.WriteEndMethod();
            }
        }
        #endregion

        #region Decline
        /// <summary>
        /// Declines through the inherited advanced workflow when there is one, passing the reason
        /// as the workflow comment, and through the standard engine decline with the same reason
        /// otherwise.
        /// </summary>
        public void Decline(long contentId, string reason)
        {
            Log.WriteStartMethod();
            try
            {
                ContentData content = this.GetItem(contentId);
                long advancedWorkflowDefinitionId = GetAdvancedWorkflowDefinitionId(
                    contentId,
                    content.FolderId,
                    EkContentInstance.RequestInformation.ContentLanguage,
                    EkContentInstance.RequestInformation);

                if (advancedWorkflowDefinitionId > 0)
                {
                    Jallavik.Cms.ContentWorkflow.ContentWorkflowManager.Decline(new Dictionary<string, object>
                                {
                                    {"WorkflowDefinitionId", advancedWorkflowDefinitionId},
                                    {"ContentId", contentId},
                                    {"Comment", reason},
                                    {"RequestInformation", EkContentInstance.RequestInformation}
                                }
                            );
                }
                else
                {
                    EkContentInstance.DeclineApproval2_0(contentId, reason);
                }
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }
        #endregion

        #region Undo Check Out
        /// <summary>
        /// Undoes a check-out through the engine; no saved edits are written by this method.
        /// </summary>
        public void Cancel(long contentId)
        {
            Log.WriteStartMethod();
            try
            {
                EkContentInstance.UndoCheckOutv2_0(contentId);
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }
        #endregion

        #region GetHtmlDifference
        /// <summary>
        /// Returns whatever HtmlDiff builds from the old and new HTML; there is no logging or
        /// request information involved.
        /// </summary>
        public string GetHtmlDifference(string oldHtml, string newHtml)
        {
            HtmlDiff diff = new HtmlDiff(oldHtml, newHtml);
            return diff.Build();
        }

        #endregion

        #region AssignTaxonomy

        /// <summary>
        /// Links a content item to a taxonomy category by adding a Content-type taxonomy item
        /// record.
        /// </summary>
        public void AssignTaxonomy(long contentId, long categoryId)
        {
            BusinessObjects.Organization.TaxonomyItemManager TaxonomyItemManager = new Organization.TaxonomyItemManager(this.RequestInformation);

            TaxonomyItemManager.Add(new TaxonomyItemData()
            {
                ItemId = contentId,
                TaxonomyId = categoryId,
                ItemType = EkEnumeration.TaxonomyItemType.Content
            });
            
        }

        #endregion

        #region RemoveTaxonomy

        /// <summary>
        /// Removes that link; the manager's Delete takes the category id first, then the content
        /// id.
        /// </summary>
        public void RemoveTaxonomy(long contentId, long categoryId)
        {
            BusinessObjects.Organization.TaxonomyItemManager TaxonomyItemManager = new Organization.TaxonomyItemManager(this.RequestInformation);

            TaxonomyItemManager.Delete(categoryId, contentId, EkEnumeration.TaxonomyItemType.Content);
        }

        #endregion

        #region UpdateContentMetadata

        /// <summary>
        /// Writes one metadata value for one item straight through the engine, with no check-out or
        /// validation here.
        /// </summary>
        public void UpdateContentMetadata(long contentId, long metadataId, string metaValue)
        {
            EkContentInstance.UpdateMetaData(contentId, metadataId, metaValue);
        }

        #endregion

        #region GetItem
        /// <summary>
        /// Reads one item by id in a resolved language and returns the first match or null. The
        /// call goes to the ContentCriteria overload of GetList, so a past-due item is expired
        /// before the result is returned.
        /// </summary>
        public ContentData GetItem(long contentId, bool returnMetadata = false)
        {
            Log.WriteStartMethod();
            try
            {
                ContentCriteria criteria = new ContentCriteria() { ReturnMetadata = returnMetadata };
                criteria.AddFilter(ContentProperty.Id, Common.CriteriaFilterOperator.EqualTo, contentId);

                // The localization data layer picks the language id to filter on from this id and
                // the request's current content language.
                int contentLanguage = this.CmsLocalizationDal.GetContentLanguage(contentId, this.RequestInformation.ContentLanguage);
                criteria.AddFilter(ContentProperty.LanguageId, CriteriaFilterOperator.EqualTo, contentLanguage);

                // Binds to GetList(ContentCriteria) because that is the criteria's declared type.
                var contentList = GetList(criteria);

                if (contentList.Count > 0)
                {
                    return (contentList[0]);
                }
                return null;


            }
            finally
            {
                Log.WriteEndMethod();
            }

        }
        #endregion

        #region GetList

        /// <summary>
        /// Returns a contentCollection based on the given parameters
        /// </summary>
        /// <param name="criteria">Criteria object to filter/sort/page</param>

        public List<ContentData> GetList(Criteria<ContentProperty> criteria)
        {
            Log.WriteStartMethod();
            try
            {
                // Plain pass-through: no expiry pass, unlike the ContentCriteria overload.
                if (this.RequestInformation.PreviewMode)
                {
                    if (this.RequestInformation.UserId <= 0)
                    {
                        throw (new CmsException(GetMessage("com: user does not have permission")));
                    }
                    return (this.CmsContentDal.GetPreviewList(criteria));
                }
                else
                {
                    return (this.CmsContentDal.GetList(criteria));
                }
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// Same read as the other overloads, but it also checks every returned item for expiry. If
        /// any item was expired, the query is run again so the returned list reflects the expiry.
        /// </summary>
        public List<ContentData> GetList(ContentCriteria criteria)
        {
            Log.WriteStartMethod();
            List<ContentData> contentList = null;

            try
            {
                if (this.RequestInformation.PreviewMode)
                {
                    if (this.RequestInformation.UserId <= 0)
                    {
                        throw (new CmsException(GetMessage("com: user does not have permission")));
                    }
                    contentList = this.CmsContentDal.GetPreviewList(criteria);
                }
                else
                {
                    contentList = this.CmsContentDal.GetList(criteria);
                }

                // `|=` still calls VerifyAndExpireDate for every item after one returns true, so
                // all past-due items are expired in one pass.
                bool expireContents = false;
                foreach (var content in contentList)
                {
                    expireContents |= VerifyAndExpireDate(content);
                }

                // A second query in the same mode (preview or not), made only when something was
                // expired; otherwise the first result is returned.
                if (expireContents)
                {
                    if (this.RequestInformation.PreviewMode)
                    {
                        contentList = this.CmsContentDal.GetPreviewList(criteria);
                    }
                    else
                    {
                        contentList = this.CmsContentDal.GetList(criteria);
                    }
                }

                return contentList;

            }
            finally
            {
                Log.WriteEndMethod();
            }
        }


        /// <summary>
        /// Metadata-criteria read with the same preview rule and no expiry pass.
        /// </summary>
        public List<ContentData> GetList(ContentMetadataCriteria criteria)
        {

            Log.WriteStartMethod();
            try
            {
                if (this.RequestInformation.PreviewMode)
                {
                    if (this.RequestInformation.UserId <= 0)
                    {
                        throw (new CmsException(GetMessage("com: user does not have permission")));
                    }
                    return (this.CmsContentDal.GetPreviewList(criteria));
                }
                else
                {
                    return (this.CmsContentDal.GetList(criteria));
                }
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// Taxonomy-criteria read with the same preview rule and no expiry pass.
        /// </summary>
        public List<ContentData> GetList(ContentTaxonomyCriteria criteria)
        {

            Log.WriteStartMethod();
            try
            {
                if (this.RequestInformation.PreviewMode)
                {
                    if (this.RequestInformation.UserId <= 0)
                    {
                        throw (new CmsException(GetMessage("com: user does not have permission")));
                    }
                    return (this.CmsContentDal.GetPreviewList(criteria));
                }
                else
                {
                    return (this.CmsContentDal.GetList(criteria));
                }
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// Collection-criteria read with the same preview rule and no expiry pass.
        /// </summary>
        public List<ContentData> GetList(ContentCollectionCriteria criteria)
        {

            Log.WriteStartMethod();
            try
            {
                if (this.RequestInformation.PreviewMode)
                {
                    if (this.RequestInformation.UserId <= 0)
                    {
                        throw (new CmsException(GetMessage("com: user does not have permission")));
                    }
                    return (this.CmsContentDal.GetPreviewList(criteria));
                }
                else
                {
                    return (this.CmsContentDal.GetList(criteria));
                }
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// Interface entry point that dispatches on the criteria's runtime type, so the matching
        /// typed overload and its data query run. Only the final branch reaches the overload with
        /// the expiry pass. The ref parameter is never reassigned.
        /// </summary>
        List<ContentData> IContentManager.GetListRef(ref ContentCriteria criteria)
        {
            if (criteria is ContentCollectionCriteria)
            {
                return this.GetList(criteria as ContentCollectionCriteria);
            }
            else if (criteria is ContentMetadataCriteria)
            {
                return this.GetList(criteria as ContentMetadataCriteria);
            }
            else if (criteria is ContentTaxonomyCriteria)
            {
                return this.GetList(criteria as ContentTaxonomyCriteria);
            }
            else
            {
                return this.GetList(criteria);
            }
        }

        /// <summary>
        /// Returns the engine's item for a history id, unchanged.
        /// </summary>
        public ContentData GetContentByHistoryId(long historyId)
        {
            Log.WriteStartMethod();
            try
            {
                return (Content.GetContentByHistoryId(historyId));
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        #endregion

        #region GetHistoryList
        /// <summary>
        /// Returns null, not an empty list, when the engine returns no array.
        /// </summary>
        public List<ContentHistoryData> GetHistoryList(long contentId)
        {
            Log.WriteStartMethod();
            try
            {
                ContentHistoryData[] contentVersions = Content.GetHistoryList(contentId);
                if (contentVersions != null)
                {
                    return contentVersions.ToList();
                }
                return null;
            }
            finally
            {
                Log.WriteEndMethod();
            }

        }
        #endregion

        #region GetContentRevisionList

        /// <summary>
        /// Plain pass-through to the data layer; there is no preview-mode check here.
        /// </summary>
        public List<ContentRevisionData> GetContentRevisionList(ContentRevisionCriteria criteria)
        {
            Log.WriteStartMethod();
            try
            {
                return (this.CmsContentDal.GetContentRevisionList(criteria));
            }
            finally
            {
                Log.WriteEndMethod();
            }

        }
        #endregion

        #region Taxonomy

        /// <summary>
        /// Plain pass-through to the data layer for the item's assigned taxonomies in the given
        /// language.
        /// </summary>
        public List<TaxonomyData> GetAssignedTaxonomyList(long contentId, int languageId)
        {
            Log.WriteStartMethod();
            try
            {
                return (this.CmsContentDal.GetAssignedTaxonomyList(contentId, languageId));
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        #endregion

        #region Strategy

        /// <summary>
        /// Loads the registered content strategies once per instance, using the "User" key, and
        /// reuses that list afterwards.
        /// </summary>
        protected List<ContentStrategy> StrategyList
        {
            get
            {
                if (this._strategyList == null)
                {
                    this._strategyList = ObjectFactory.GetStrategyList<ContentStrategy>("User");
                }

                return this._strategyList;
            }
        }

        /// <summary>
        /// Backing field for StrategyList; null until first access.
        /// </summary>
        private List<ContentStrategy> _strategyList = null;

        /// <summary>
        /// Runs every strategy's before-add hook in list order. Each strategy gets its own event
        /// args built from the item's id.
        /// </summary>
        protected void OnBeforeAddContent(ContentData contentData)
        {
            foreach (Extensibility.ContentStrategy extension in this.StrategyList)
            {
                Extensibility.CmsEventArgs args = new Extensibility.CmsEventArgs((contentData.Id), this.RequestInformation);
                extension.OnBeforeAddContent(contentData, args);
                // Called after each strategy with that strategy's args and this method's own name,
                // "OnBeforeAddContent", read by reflection. It runs before the next strategy.
                extension.CheckCancelAction(System.Reflection.MethodBase.GetCurrentMethod().Name, args);
            }
        }

        /// <summary>
        /// Runs every strategy's after-add hook; after-hooks have no cancel check.
        /// </summary>
        protected void OnAfterAddContent(ContentData contentData)
        {
            foreach (Extensibility.ContentStrategy extension in this.StrategyList)
            {
                Extensibility.CmsEventArgs args = new Extensibility.CmsEventArgs((contentData.Id), this.RequestInformation);
                extension.OnAfterAddContent(contentData, args);
            }
        }

        /// <summary>
        /// Before-delete hook for every strategy, followed by the same per-strategy cancel check,
        /// here named "OnBeforeDeleteContent".
        /// </summary>
        protected void OnBeforeDeleteContent(Int64 id)
        {
            foreach (Extensibility.ContentStrategy extension in this.StrategyList)
            {
                Extensibility.CmsEventArgs args = new Extensibility.CmsEventArgs(id, this.RequestInformation);
                extension.OnBeforeDeleteContent(id, args);
                extension.CheckCancelAction(System.Reflection.MethodBase.GetCurrentMethod().Name, args);
            }
        }

        /// <summary>
        /// After-delete hook for every strategy, with args built from the id alone.
        /// </summary>
        protected void OnAfterDeleteContent(Int64 id)
        {
            foreach (Extensibility.ContentStrategy extension in this.StrategyList)
            {
                Extensibility.CmsEventArgs args = new Extensibility.CmsEventArgs(id, this.RequestInformation);
                extension.OnAfterDeleteContent(id, args);
            }
        }

        /// <summary>
        /// Before-publish hook with the per-strategy cancel check under "OnBeforePublishContent".
        /// </summary>
        protected void OnBeforePublishContent(ContentData content)
        {
            foreach (Extensibility.ContentStrategy extension in this.StrategyList)
            {
                Extensibility.CmsEventArgs args = new Extensibility.CmsEventArgs(content.Id, this.RequestInformation);
                extension.OnBeforePublishContent(content, args);
                extension.CheckCancelAction(System.Reflection.MethodBase.GetCurrentMethod().Name, args);
            }
        }

        /// <summary>
        /// After-publish hook for every strategy; there is no cancel check.
        /// </summary>
        protected void OnAfterPublishContent(ContentData content)
        {
            foreach (Extensibility.ContentStrategy extension in this.StrategyList)
            {
                Extensibility.CmsEventArgs args = new Extensibility.CmsEventArgs(content.Id, this.RequestInformation);
                extension.OnAfterPublishContent(content, args);
            }
        }

        /// <summary>
        /// Before-update hook with the per-strategy cancel check under "OnBeforeUpdateContent".
        /// </summary>
        protected void OnBeforeUpdateContent(ContentData contentData)
        {
            foreach (Extensibility.ContentStrategy extension in this.StrategyList)
            {
                Extensibility.CmsEventArgs args = new Extensibility.CmsEventArgs((contentData.Id), this.RequestInformation);
                extension.OnBeforeUpdateContent(contentData, args);
                extension.CheckCancelAction(System.Reflection.MethodBase.GetCurrentMethod().Name, args);
            }
        }

        /// <summary>
        /// After-update hook for every strategy; there is no cancel check.
        /// </summary>
        protected void OnAfterUpdateContent(ContentData contentData)
        {
            foreach (Extensibility.ContentStrategy extension in this.StrategyList)
            {
                Extensibility.CmsEventArgs args = new Extensibility.CmsEventArgs((contentData.Id), this.RequestInformation);
                extension.OnAfterUpdateContent(contentData, args);
            }
        }

        #endregion

        #region Helper Methods
        /// <summary>
        /// Adds a folder check to the base validation: for ContentData, a FolderId that
        /// GetFolderById cannot resolve throws "invalid folder id". Other data types get only the
        /// base checks.
        /// </summary>
        protected override void ValidateDataObject<T>(CmsData<T> data)
        {
            base.ValidateDataObject<T>(data);

            var contentData = data as ContentData;

            if (contentData != null &&
                this.Content.GetFolderById(contentData.FolderId) == null)
            {
                throw (new CmsException("invalid folder id"));
            }
        }

        /// <summary>
        /// Returns true after asking the engine to expire the item when it is not an archive type
        /// and its EndDate string parses to a time at or before now in UTC. Returns false
        /// otherwise, including when EndDate is empty or does not parse.
        /// </summary>
        public bool VerifyAndExpireDate(Jallavik.Cms.ContentData data)
        {
            bool expiredContent = false;
            DateTime endDate;

            // Conditions are checked left to right, so archive types never have their end date
            // parsed, and the comparison runs only after a successful parse.
            if (
                                !(Jallavik.Cms.Common.EkConstants.IsArchiveContentType(data.ContType))
                                && DateTime.TryParse(data.EndDate, out endDate)
                                && endDate <= DateTime.UtcNow)
            {
                this.EkContentInstance.CheckForExpiration(data);
                expiredContent = true;
            }

            return expiredContent;
        }

        #endregion
    }
}
