/*
 * Builds the action menu for one content item in one viewing context (items such as view, edit,
 * check-in, approve and delete) and renders it to HTML through an XSLT stylesheet. A constructor
 * records the content, user, folder, language and context, and resolves the user's permission
 * flags at once. GetDmsMenu calls GetDmsMenuData, which reads the page number and then calls
 * GetContent. GetContent loads the content through GetContentState, branches on workflow status
 * and permissions, and asks the GetMenuItem* builders for items whose href and onclick carry
 * action URLs and script calls. The items are sorted by group plus order, serialized to XML and
 * transformed with a stylesheet chosen by menu type, whose text is kept in the ASP.NET runtime
 * cache. Several builders read state that earlier steps leave in fields, such as the loaded
 * content, the edit-submit flag, the checkout holder and the domain-folder flag, so the call order
 * inside GetContent matters.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Web;
using System.Xml;
using System.Xml.Serialization;
using System.Xml.XPath;
using System.Xml.Xsl;
using Jallavik.Cms;
using Jallavik.Cms.Common;
using Jallavik.Cms.Settings.DxH;
using Jallavik.Cms.Framework.Settings.DxH;
using Jallavik.Cms.BusinessObjects.ContentWorkflow;
using Jallavik.Cms.DataIO.LicenseManager;

namespace Jallavik.Cms.Workarea.Dms
{
    /// <summary>
    /// Generates the Dms Menu.
    /// </summary>
    public class DmsMenu
    {
        #region Fields

        /// <summary>
        /// Page number taken from the "currentPage" query parameter in GetDmsMenuData. It stays 0
        /// when the parameter or the HTTP context is absent, and it is appended to check-in,
        /// publish, request-check-in and back-link URLs.
        /// </summary>
        private long currentPage;
        private long m_ContentId;
        /// <summary>
        /// Viewing context (workarea, community group, community user, favorites or taxonomy). It
        /// selects URL shapes, script handlers and the stylesheet used for rendering.
        /// </summary>
        private jallavikDmsMenuMenuType m_DmsMenuType;
        /// <summary>
        /// Numeric content type given by the caller. The builders compare it with literal values
        /// such as 1, 2, 4, 101, 102 and 104, and keep it separate from the type string read from
        /// the loaded content.
        /// </summary>
        private int m_ContentType;
        /// <summary>
        /// Starts as the plain content subtype. GetContentState replaces it with the loaded
        /// content's subtype, and the page-builder and web-event branches then test that value.
        /// </summary>
        private Jallavik.Cms.Common.EkEnumeration.CMSContentSubtype m_ContentSubType;
        private int m_ContentLanguage;
        private long m_UserId;
        private long m_FolderId;
        private long m_taxonomyOverrideId;
        private long m_CommunityGroupId;
        /// <summary>
        /// Sent in many URLs as officeInstalled. For type 101 content it also decides whether the
        /// office-specific view and edit items are built at all.
        /// </summary>
        private bool m_CreateIESpecificMenu;
        private bool m_IsPhotoGallery;
        /// <summary>
        /// Set in GetContent when the inherited workflow definition id is positive. It switches the
        /// approve and delete items to their advanced-workflow forms.
        /// </summary>
        private bool _isadvancedworkflow;
        private long _advanceworkflowdefid;
        private string m_ActionType;
        private string m_BackUrl;
        /// <summary>
        /// Name and id of the user holding a checkout. The names are filled only in the admin
        /// checked-out branch of GetContent, while the id is also written by
        /// IsUserContentSubmitter. GetMenuItemRequestCheckIn reads all three, so they must be set
        /// before it runs.
        /// </summary>
        private string m_CheckedOutUserFirstName;
        private string m_CheckedOutUserLastName;
        private long m_CheckedOutUserId;
        /// <summary>
        /// Lifetime in seconds of the cached stylesheet text, applied as an absolute expiry in
        /// CacheString.
        /// </summary>
        private double m_CacheTimeSpan;
        /// <summary>
        /// File URI of the stylesheet picked in GetDmsMenu. It is also the cache key, so it must be
        /// set before GetXsltResolver runs.
        /// </summary>
        private Uri m_XsltLocation;
        /// <summary>
        /// Written by CanUserEditSumbit and read by GetMenuItemsEdit and
        /// GetMenuItemsApproveDecline, which turn it into the pullapproval URL value.
        /// </summary>
        private bool m_UserCanEditSubmit;
        /// <summary>
        /// Permission flags of the user. Most checks test single flags with &amp;, but the
        /// analytics check in GetMenuItemsView compares the whole value.
        /// </summary>
        private ContentAPI.userPermissions m_UserPermissions;
        /// <summary>
        /// Published content loaded by GetContentState. Nearly every item builder dereferences it
        /// (status, quicklink, asset data, type), so the builders can run only after a successful
        /// load.
        /// </summary>
        private ContentData m_ContentData;
        /// <summary>
        /// Shared API instance created in the constructor. It serves folder lookup, permission
        /// loading and request information for the whole object.
        /// </summary>
        private ContentAPI m_ContentApi;
        private EkMessageHelper m_MessageHelper;
        /// <summary>
        /// Backing field for the lazily loaded FolderData property.
        /// </summary>
        private FolderData m_folderData;
        private Jallavik.Cms.Content.EkContent m_refContent;

        #endregion

        #region Constructors

        /// <summary>
        /// The shorter overloads forward to the full constructor with taxonomy override 0,
        /// community group 0, photo gallery false and no back URL.
        /// </summary>
        public DmsMenu(jallavikDmsMenuMenuType menuType, long contentId, long userId, int contentLanguage, long folderId, int contentType, bool createIESpecificMenu)
            : this(menuType, contentId, userId, contentLanguage, folderId, contentType, createIESpecificMenu, 0, 0, false, null)
        {
        }

        public DmsMenu(jallavikDmsMenuMenuType menuType, long contentId, long userId, int contentLanguage, long folderId, int contentType, bool createIESpecificMenu, string backURL)
            : this(menuType, contentId, userId, contentLanguage, folderId, contentType, createIESpecificMenu, 0, 0, false, backURL)
        {
        }

        public DmsMenu(jallavikDmsMenuMenuType menuType, long contentId, long userId, int contentLanguage, long folderId, int contentType, bool createIESpecificMenu, long taxonomyOverrideId)
            : this(menuType, contentId, userId, contentLanguage, folderId, contentType, createIESpecificMenu, taxonomyOverrideId, 0, false, null)
        {
        }

        public DmsMenu(jallavikDmsMenuMenuType menuType, long contentId, long userId, int contentLanguage, long folderId, int contentType, bool createIESpecificMenu, long taxonomyOverrideId, long communityGroupId)
            : this(menuType, contentId, userId, contentLanguage, folderId, contentType, createIESpecificMenu, taxonomyOverrideId, communityGroupId, false, null)
        {
        }

        public DmsMenu(jallavikDmsMenuMenuType menuType, long contentId, long userId, int contentLanguage, long folderId, int contentType, bool createIESpecificMenu, bool isPhotoGallery)
            : this(menuType, contentId, userId, contentLanguage, folderId, contentType, createIESpecificMenu, 0, 0, isPhotoGallery, null)
        {
        }

        /// <summary>
        /// Assignment order matters here. The API and message helper come first because
        /// GetUserPermission and later label lookups use them. ContentId must be assigned before
        /// GetUserPermission, because the permission flags are read for that content.
        /// </summary>
        public DmsMenu(jallavikDmsMenuMenuType menuType, long contentId, long userId, int contentLanguage, long folderId, int contentType, bool createIESpecificMenu, long taxonomyOverrideId, long communityGroupId, bool isPhotoGallery, string backURL)
        {
            m_ContentApi = new ContentAPI();
            m_MessageHelper = m_ContentApi.EkMsgRef;
            MenuType = menuType;
            ContentId = contentId;
            UserId = userId;
            ContentLanguage = contentLanguage;
            FolderId = folderId;
            ContentType = contentType;
            ContentSubType = Jallavik.Cms.Common.EkEnumeration.CMSContentSubtype.Content;
            CreateIESpecificMenu = createIESpecificMenu;
            TaxonomyOverrideId = taxonomyOverrideId;
            CommunityGroupId = communityGroupId;
            IsPhotoGallery = isPhotoGallery;
            BackUrl = backURL;
            // The default cache lifetime is 604800 seconds, which is 7 × 24 × 3600, or seven days.
            CacheTimeSpan = 604800;
            // The flags are resolved once here and never refreshed, so they reflect the user and
            // the content given at construction.
            GetUserPermission(UserId);
            UserCanEditSubmit = false;
        }

        #endregion

        #region Accessors

        /// <summary>
        /// Protected so that a derived class can read the stylesheet location. GetDmsMenu assigns
        /// it for each menu type it handles.
        /// </summary>
        protected Uri XsltLocation
        {
            get { return m_XsltLocation; }
            set { m_XsltLocation = value; }
        }

        private long AdvanceWorkflowdefId
        {
            get { return _advanceworkflowdefid; }
            set { _advanceworkflowdefid = value; }
        }

        private bool IsAdvancedWorkflow
        {
            get { return _isadvancedworkflow; }
            set { _isadvancedworkflow = value; }
        }
        
        private ContentAPI.userPermissions UserPermissions
        {
            get { return m_UserPermissions; }
            set { m_UserPermissions = value; }
        }
        
        private jallavikDmsMenuMenuType MenuType
        {
            get { return m_DmsMenuType; }
            set { m_DmsMenuType = value; }
        }
        
        private bool UserCanEditSubmit
        {
            get { return m_UserCanEditSubmit; }
            set { m_UserCanEditSubmit = value; }
        }
        
        private bool CreateIESpecificMenu
        {
            get { return m_CreateIESpecificMenu; }
            set { m_CreateIESpecificMenu = value; }
        }

        private bool IsPhotoGallery
        {
            get { return m_IsPhotoGallery; }
            set { m_IsPhotoGallery = value; }
        }
        
        private long ContentId
        {
            get { return m_ContentId; }
            set { m_ContentId = value; }
        }
        
        private long UserId
        {
            get { return m_UserId; }
            set { m_UserId = value; }
        }
        
        private long FolderId
        {
            get { return m_FolderId; }
            set { m_FolderId = value; }
        }
        
        private int ContentType
        {
            get { return m_ContentType; }
            set { m_ContentType = value; }
        }
        
        private Jallavik.Cms.Common.EkEnumeration.CMSContentSubtype ContentSubType
        {
            get { return m_ContentSubType; }
            set { m_ContentSubType = value; }
        }
        
        private int ContentLanguage
        {
            get { return m_ContentLanguage; }
            set { m_ContentLanguage = value; }
        }
        
        /// <summary>
        /// Public so a caller can change the cache lifetime before calling GetDmsMenu. The change
        /// affects only entries inserted afterwards, because the expiry is fixed when the entry is
        /// inserted.
        /// </summary>
        public double CacheTimeSpan
        {
            get { return m_CacheTimeSpan; }
            set { m_CacheTimeSpan = value; }
        }
        
        private string ActionType
        {
            get { return m_ActionType; }
            set { m_ActionType = value; }
        }
        
        /// <summary>
        /// The caller's page URL, or null. When it is set, GetBackQSParams derives the back link
        /// from it instead of from the default folder listing.
        /// </summary>
        private string BackUrl
        {
            get { return m_BackUrl; }
            set { m_BackUrl = value; }
        }
  
        /// <summary>
        /// Zero means no taxonomy override. Most edit URLs then leave out the TaxonomyId parameter,
        /// but the membership and dynamic-box forms always send it.
        /// </summary>
        private long TaxonomyOverrideId
        {
            get { return m_taxonomyOverrideId; }
            set { m_taxonomyOverrideId = value; }
        }

        private long CommunityGroupId
        {
            get { return m_CommunityGroupId; }
            set { m_CommunityGroupId = value; }
        }

        private EkMessageHelper MessageHelper
        {
            get { return m_MessageHelper; }
            set { m_MessageHelper = value; }
        }

        private string CheckedOutUserFirstName
        {
            get { return m_CheckedOutUserFirstName; }
        }

        private string CheckedOutUserLastName
        {
            get { return m_CheckedOutUserLastName; }
        }

        private long CheckedOutUserId
        {
            get { return m_CheckedOutUserId; }
        }

        /// <summary>
        /// The first read fetches the folder by FolderId and keeps it for the life of the object.
        /// Because the test is on null, a null lookup result is fetched again on the next read.
        /// </summary>
        private FolderData FolderData
        {
            get
            {
                if (m_folderData == null)
                {
                    m_folderData = m_ContentApi.GetFolderById(FolderId);
                }
                return m_folderData;
            }
            set
            {
                m_folderData = value;
            }
        }

        /// <summary>
        /// Set to the text "true" or "false" in GetContent's approved branches before any sync item
        /// is built. GetMenuItemsSync pastes it unquoted into the sync script, where it becomes a
        /// JavaScript boolean.
        /// </summary>
        string isDomainFolder = "false";

        #endregion

        #region Methods

        /// <summary>
        /// Builds the menu object without rendering it. currentPage is read first because the URL
        /// builders called from GetContent append it. Outside an HTTP request the page number keeps
        /// its previous value, and a non-numeric currentPage makes long.Parse throw.
        /// </summary>
        public jallavik GetDmsMenuData()
        {
            if (System.Web.HttpContext.Current != null)
            {
                if (System.Web.HttpContext.Current.Request.QueryString["currentPage"] != null)
                {
                    currentPage = long.Parse(System.Web.HttpContext.Current.Request.QueryString["currentPage"].ToString());
                }
            }
            // The wrapper holds one menu, which holds one content item carrying the sorted items.
            jallavik myDmsMenu = new jallavik();
            myDmsMenu.dmsMenu = GetContent();

            return myDmsMenu;
        }

        /// <summary>
        /// Renders the menu. It serializes the data to XML, reparses it for XPath, picks a
        /// stylesheet by menu type, gets the stylesheet text from cache or disk, compiles it and
        /// runs the transform with the caller's arguments. The stylesheet choice must come before
        /// GetXsltResolver, because the cache key and the disk path are both taken from
        /// XsltLocation.
        /// </summary>
        public string GetDmsMenu(XsltArgumentList myXsltArguments)
        {

            jallavik myDmsMenu = GetDmsMenuData();

            // The serialized XML uses the "tellara" prefix for this namespace, and the stylesheets
            // match on it.
            XmlSerializerNamespaces ns = new XmlSerializerNamespaces();
            ns.Add("tellara", "http://www.vendor.example/cms/workarea/dms/dmsmenu");

            // The serializer writes into an invariant-culture string writer. The flush pushes any
            // buffered output into that writer before its string is read back.
            System.Xml.Serialization.XmlSerializer s = new System.Xml.Serialization.XmlSerializer(typeof(jallavik));
            StringWriter stringWriter = new StringWriter(System.Globalization.CultureInfo.InvariantCulture);
            XmlTextWriter xmlWriter = new XmlTextWriter(stringWriter);
            s.Serialize(xmlWriter, myDmsMenu, ns);
            xmlWriter.Flush();
            StringReader xmlReader = new StringReader(stringWriter.ToString());
            
            // Parsing the serialized text into an XPathDocument gives the transform a read-only
            // input tuned for XPath queries.
            XPathDocument xDoc = new XPathDocument(xmlReader);
            // The application path is put in front of each stylesheet's relative path before
            // MapPath turns it into a physical file path.
            string refApplicationPath = m_ContentApi.RequestInformationRef.ApplicationPath;
            switch (MenuType)
            {
                case jallavikDmsMenuMenuType.Workarea:
                    XsltLocation = new Uri("file://" + HttpContext.Current.Request.MapPath(refApplicationPath + "DmsMenu/xslt/Workarea.xslt"));
                    break;
                // Community group, community user and favorites contexts all share one stylesheet.
                case jallavikDmsMenuMenuType.CommunityGroup:
                case jallavikDmsMenuMenuType.CommunityUser:
                case jallavikDmsMenuMenuType.Favorites:
                    XsltLocation = new Uri("file://" + HttpContext.Current.Request.MapPath(refApplicationPath + "DmsMenu/xslt/Community.xslt"));
                    break;
                case jallavikDmsMenuMenuType.Taxonomy:
                    XsltLocation = new Uri("file://" + HttpContext.Current.Request.MapPath(refApplicationPath + "DmsMenu/xslt/Taxonomy.xslt"));
                    break;
            }
            // The stylesheet is compiled from the text returned by GetXsltResolver, not read from
            // the file directly, so a valid cached copy avoids a disk read.
            XPathDocument resolver = new XPathDocument(GetXsltResolver());
            XslCompiledTransform myXslTransform = new XslCompiledTransform();
            try
            {
                // TrustedXslt enables the document() function and embedded script blocks in the
                // stylesheet. The resolver is constructed with the stylesheet location.
                myXslTransform.Load(resolver, XsltSettings.TrustedXslt, new MyResolver(XsltLocation));
            }
            catch (XsltCompileException ex)
            {
                var message = ex.Message;
            }

            StringWriter myWriter = new StringWriter(System.Globalization.CultureInfo.InvariantCulture);
            xmlWriter = new XmlTextWriter(myWriter);
            // The output goes straight into myWriter. The caller's argument list supplies the
            // stylesheet parameters and extension objects.
            myXslTransform.Transform(xDoc, myXsltArguments, myWriter);
            xmlWriter.Flush();

            return myWriter.ToString();
        }

        #endregion

        #region Private

        /// <summary>
        /// Decides which items appear. It loads the content first, and if the load fails it returns
        /// an empty content item with no entries. Otherwise it checks advanced workflow, where
        /// users who are not valid participants see view items only. For everyone else the content
        /// status picks a case, and inside each case the Admin flag splits the path into two
        /// branches. Edit and Delete flags, role checks and checkout ownership then add further
        /// items. The items are sorted last.
        /// </summary>
        private jallavikDmsMenu GetContent()
        {
            jallavikDmsMenu myDmsMenu = new jallavikDmsMenu();

            myDmsMenu.menuType = MenuType;
            List<dmsMenuItem> myDmsMenuItems = new List<dmsMenuItem>();
            approvers myUserApprovalStatus;
            // Must run first. It loads m_ContentData and sets ContentSubType, which every builder
            // below depends on.
            dmsContentItem myDmsContentItem = GetContentState(ContentId);

            if (myDmsContentItem != null)
            {
                ContentWorkflowUtilities objContentWorkflowUtilities = new ContentWorkflowUtilities(m_ContentApi.RequestInformationRef);
                // A positive inherited workflow definition id for this content, folder and
                // language marks the content as being under advanced workflow. Zero or a negative
                // id leaves the flag false.
                AdvanceWorkflowdefId = objContentWorkflowUtilities.GetInheritedWorkflowDefinitionId(ContentId, FolderId, ContentLanguage);
                if (AdvanceWorkflowdefId > 0)
                    IsAdvancedWorkflow = true;
                // Under advanced workflow, a user who is not a valid participant of that
                // definition sees view items only, whatever their permission flags.
                if (IsAdvancedWorkflow && !objContentWorkflowUtilities.IsValidWorkflowUser(AdvanceWorkflowdefId, ContentId, m_ContentApi.RequestInformationRef.UserId))
                {
                    myDmsMenuItems.AddRange(GetMenuItemsView(myDmsContentItem.contentType));
                }
                else
                {
                    // Each status is handled in two mutually exclusive branches: one for users
                    // without the Admin flag and one for users with it.
                    switch (myDmsContentItem.status)
                    {
                        case Jallavik.Cms.Workarea.Dms.dmsContentItemStatus.approved:
                            // Non-admin, approved content. View items are always added. The Edit
                            // flag adds edit items, and in community cases also copy and
                            // distribute, plus rotate items for gallery images. Sync requires an
                            // edit or approve-publish role. The Delete flag adds delete, and
                            // content whose ExternalTypeId is 1 gets the update-from-DxH item.
                            if ((UserPermissions & ContentAPI.userPermissions.Admin) != ContentAPI.userPermissions.Admin)
                            {
                                myDmsMenuItems.AddRange(GetMenuItemsView(myDmsContentItem.contentType));
                                if ((UserPermissions & ContentAPI.userPermissions.Edit) == ContentAPI.userPermissions.Edit)
                                {
                                    myDmsMenuItems.AddRange(GetMenuItemsEdit(myDmsContentItem.contentType, myDmsContentItem.status));
                                    // Copy and distribute need the Edit flag on this path, and
                                    // they apply only in community menus or in folders flagged as
                                    // community folders.
                                    if (IsDmsCommunityMenu() || FolderData.IsCommunityFolder)
                                    {
                                        if (IsCopyAllowed())
                                        {
                                            myDmsMenuItems.Add(GetMenuItemCopy(myDmsContentItem));
                                        }

                                        // Distribute needs a community group, either through the
                                        // menu type or through a positive group id.
                                        // IsDistributeAllowed still checks the group's own
                                        // settings.
                                        if (MenuType == jallavikDmsMenuMenuType.CommunityGroup || CommunityGroupId > 0)
                                        {
                                            if(IsDistributeAllowed())
                                            {
                                                myDmsMenuItems.Add(GetMenuItemDistribute());
                                            }
                                        }
                                    }
                                    // The Edit test repeats the enclosing check. Rotate items
                                    // appear only for image content shown in a photo gallery.
                                    if (((UserPermissions & ContentAPI.userPermissions.Edit) == ContentAPI.userPermissions.Edit) && ContentType == EkConstants.ImageContent && IsPhotoGallery)
                                    {
                                        myDmsMenuItems.Add(GetMenuItemRotateCW());
                                        myDmsMenuItems.Add(GetMenuItemRotateCCW());
                                    }
                                }
                                SiteAPI siteAPI = new SiteAPI();
                                var siteRef = siteAPI.EkSiteRef;
                                // The domain-folder flag must be written before GetMenuItemsSync
                                // runs, because that method embeds the flag in the sync script.
                                if (FolderData.IsDomainFolder)
                                {
                                    isDomainFolder = "true";
                                }
                                else
                                {
                                    isDomainFolder = "false";
                                }
                                // Sync needs three things: an edit-content or approve-publish
                                // role, the sync feature licensed, and sync enabled for the
                                // request. Content of type 3333 never gets sync items.
                                if (CanUserSync())
                                {                                   
                                    if (LicenseManager.IsFeatureEnable(siteAPI.RequestInformationRef, Feature.DmsSyncUtility, false) && m_ContentApi.RequestInformationRef.IsSyncEnabled)
                                    {
                                        if (m_ContentData.Type.ToString() != "3333")
                                        {
                                            myDmsMenuItems.AddRange(GetMenuItemsSync(myDmsContentItem.contentType));
                                        }
                                    }
                                }
                                if ((UserPermissions & ContentAPI.userPermissions.Delete) == ContentAPI.userPermissions.Delete)
                                {
                                    // Delete is withheld only for a catalog entry that has already
                                    // been ordered. Any other type passes the first test, and an
                                    // unordered catalog entry passes the second.
                                    if (ContentType != (int)EkEnumeration.CMSContentType.CatalogEntry || !m_ContentApi.EkContentRef.IsOrdered(ContentId))
                                    {
                                        myDmsMenuItems.Add(GetMenuItemDelete());
                                    }
                                }
                                if (m_ContentData.ExternalTypeId == 1)
                                {
                                    myDmsMenuItems.Add(GetMenuItemUpdateFromDxH());
                                }
                            }
                            else if ((UserPermissions & ContentAPI.userPermissions.Admin) == ContentAPI.userPermissions.Admin)
                            {
                                myDmsMenuItems.AddRange(GetMenuItemsView(myDmsContentItem.contentType));
                                myDmsMenuItems.AddRange(GetMenuItemsEdit(myDmsContentItem.contentType, myDmsContentItem.status));
                                SiteAPI siteAPI = new SiteAPI();
                                var siteRef = siteAPI.EkSiteRef;
                                if (FolderData.IsDomainFolder)
                                {
                                    isDomainFolder = "true";
                                }
                                else
                                {
                                    isDomainFolder = "false";
                                }
                                // Unlike the non-admin path, no role check is made before offering
                                // sync.
                                if (LicenseManager.IsFeatureEnable(siteAPI.RequestInformationRef, Feature.DmsSyncUtility, false) && m_ContentApi.RequestInformationRef.IsSyncEnabled)
                                {
                                    if (m_ContentData.Type.ToString() != "3333" && !IsDmsCommunityMenu() && m_ContentData.SubType != EkEnumeration.CMSContentSubtype.WebEvent)
                                    {
                                        myDmsMenuItems.AddRange(GetMenuItemsSync(myDmsContentItem.contentType));
                                    }
                                }
                                // The same ordered-catalog rule as above applies, but no Delete
                                // flag is needed.
                                if ((ContentType != (int)EkEnumeration.CMSContentType.CatalogEntry || !m_ContentApi.EkContentRef.IsOrdered(ContentId)))
                                {
                                    myDmsMenuItems.Add(GetMenuItemDelete());
                                }
                                if (m_ContentData.ExternalTypeId == 1)
                                {
                                    myDmsMenuItems.Add(GetMenuItemUpdateFromDxH());
                                }
                                if (IsDmsCommunityMenu() || FolderData.IsCommunityFolder)
                                {
                                    if (IsCopyAllowed() && MenuType != jallavikDmsMenuMenuType.Taxonomy && MenuType != jallavikDmsMenuMenuType.Workarea)
                                    {
                                        myDmsMenuItems.Add(GetMenuItemCopy(myDmsContentItem));
                                    }

                                    if (MenuType == jallavikDmsMenuMenuType.CommunityGroup || CommunityGroupId > 0)
                                    {
                                        if (IsDistributeAllowed())
                                        {
                                            myDmsMenuItems.Add(GetMenuItemDistribute());
                                        }
                                    }
                                }
                                if (ContentType == EkConstants.ImageContent && IsPhotoGallery)
                                {
                                    myDmsMenuItems.Add(GetMenuItemRotateCW());
                                    myDmsMenuItems.Add(GetMenuItemRotateCCW());
                                }
                            }
                            break;
                        // Checked-in content. The Edit flag adds edit items and the
                        // submit-or-publish item. The Delete flag adds delete unless the content
                        // is an ordered catalog entry. Admins get all of these without flag
                        // checks.
                        case Jallavik.Cms.Workarea.Dms.dmsContentItemStatus.checkedIn:
                            if ((UserPermissions & ContentAPI.userPermissions.Admin) != ContentAPI.userPermissions.Admin)
                            {
                                myDmsMenuItems.AddRange(GetMenuItemsView(myDmsContentItem.contentType));
                                if ((UserPermissions & ContentAPI.userPermissions.Edit) == ContentAPI.userPermissions.Edit)
                                {
                                    myDmsMenuItems.AddRange(GetMenuItemsEdit(myDmsContentItem.contentType, myDmsContentItem.status));
                                    myDmsMenuItems.Add(GetMenuItemSubmitPublish());
                                }
                                if (((UserPermissions & ContentAPI.userPermissions.Delete) == ContentAPI.userPermissions.Delete) && !(ContentType == (int)EkEnumeration.CMSContentType.CatalogEntry && m_ContentApi.EkContentRef.IsOrdered(ContentId)))
                                {
                                    myDmsMenuItems.Add(GetMenuItemDelete());
                                }
                            }
                            else if ((UserPermissions & ContentAPI.userPermissions.Admin) == ContentAPI.userPermissions.Admin)
                            {
                                myDmsMenuItems.AddRange(GetMenuItemsView(myDmsContentItem.contentType));
                                myDmsMenuItems.AddRange(GetMenuItemsEdit(myDmsContentItem.contentType, myDmsContentItem.status));
                                myDmsMenuItems.Add(GetMenuItemSubmitPublish());
                                if (!(ContentType == (int)EkEnumeration.CMSContentType.CatalogEntry && m_ContentApi.EkContentRef.IsOrdered(ContentId)))
                                {
                                    myDmsMenuItems.Add(GetMenuItemDelete());
                                }
                            }
                            break;
                        // Checked-out content, non-admin. The user who holds the checkout gets
                        // edit items and check-in. A folder user admin who does not hold it gets
                        // request check-in and, unless the type is 3333, forced check-in. Anyone
                        // else with the Edit right on this content gets request check-in only.
                        case Jallavik.Cms.Workarea.Dms.dmsContentItemStatus.checkedOut:
                            if ((UserPermissions & ContentAPI.userPermissions.Admin) != ContentAPI.userPermissions.Admin)
                            {
                                myDmsMenuItems.AddRange(GetMenuItemsView(myDmsContentItem.contentType));
                                // Besides answering the question, IsUserContentSubmitter stores
                                // the checkout holder's id. The request-check-in items built in
                                // the branches below send that id as userIdTo.
                                if (IsUserContentSubmitter())
                                {
                                    myDmsMenuItems.AddRange(GetMenuItemsEdit(myDmsContentItem.contentType, myDmsContentItem.status));
                                    myDmsMenuItems.Add(GetMenuItemCheckIn());
                                }
                                else if (IsUserFolderAdmin())
                                {
                                    myDmsMenuItems.Add(GetMenuItemRequestCheckIn());
                                    // ContentType is the integer given to the constructor,
                                    // compared here as text with 3333.
                                    if (ContentType.ToString() != "3333")
                                    {
                                        myDmsMenuItems.Add(GetMenuItemCheckIn(true));
                                    }
                                }
                                else
                                {
                                    // A separate API instance checks the Edit right for this
                                    // content, language and user.
                                    Jallavik.Cms.Content.EkContent refContent = new ContentAPI().EkContentRef;
                                    if (refContent.IsAllowed(ContentId, ContentLanguage, "content", "Edit", UserId))
                                    {
                                        myDmsMenuItems.Add(GetMenuItemRequestCheckIn());
                                    }
                                }
                            }
                            else if ((UserPermissions & ContentAPI.userPermissions.Admin) == ContentAPI.userPermissions.Admin)
                            {
                                // Checked-out content, admin. Admins read the staged copy to learn
                                // who holds the checkout. The holder gets check-in, plus edit
                                // items while the staged status is still "O". Anyone else gets
                                // forced check-in and request check-in. If the staged copy is
                                // null, only the view items remain.
                                myDmsMenuItems.AddRange(GetMenuItemsView(myDmsContentItem.contentType));
                                ContentAPI contentAPI = new ContentAPI();
                                ContentData myData = contentAPI.GetContentById(ContentId, ContentAPI.ContentResultType.Staged);
                                if (myData != null)
                                {
                                    if (myData.UserId == contentAPI.RequestInformationRef.UserId && myData.Status == "O")
                                    {
                                        myDmsMenuItems.AddRange(GetMenuItemsEdit(myDmsContentItem.contentType, myDmsContentItem.status));
                                    }
                                    if (myData.UserId == contentAPI.RequestInformationRef.UserId)
                                    {
                                        myDmsMenuItems.Add(GetMenuItemCheckIn());
                                    }
                                    else
                                    {
                                        // The holder's name and id must be recorded before
                                        // GetMenuItemRequestCheckIn builds its tooltip and
                                        // userIdTo.
                                        m_CheckedOutUserFirstName = myData.EditorFirstName;
                                        m_CheckedOutUserLastName = myData.EditorLastName;
                                        m_CheckedOutUserId = myData.UserId;
                                        myDmsMenuItems.Add(GetMenuItemCheckIn(true));
                                        myDmsMenuItems.Add(GetMenuItemRequestCheckIn());
                                    }
                                }
                            }
                            break;
                        // Content submitted for approval. The approver level is computed once for
                        // both branches.
                        case Jallavik.Cms.Workarea.Dms.dmsContentItemStatus.submittedForApproval:
                            myUserApprovalStatus = IsUserApprover();
                            if ((UserPermissions & ContentAPI.userPermissions.Admin) != ContentAPI.userPermissions.Admin)
                            {
                                myDmsMenuItems.AddRange(GetMenuItemsView(myDmsContentItem.contentType));
                                if (myUserApprovalStatus != approvers.notApprover)
                                {
                                    CanUserEditSumbit();
                                }
                                if ((UserPermissions & ContentAPI.userPermissions.Edit) == ContentAPI.userPermissions.Edit)
                                {
                                    // Submitters and approvers who have the Edit flag get edit
                                    // items.
                                    if (IsUserContentSubmitter() || myUserApprovalStatus != approvers.notApprover)
                                    {
                                        myDmsMenuItems.AddRange(GetMenuItemsEdit(myDmsContentItem.contentType, myDmsContentItem.status));
                                    }
                                }
                                PermissionData currentPermissionData = m_ContentApi.LoadPermissions(ContentId, "content", ContentAPI.PermissionResultType.Content);
                                // Non-admin approvers get approve and decline only when the loaded
                                // content permissions do not grant edit.
                                if (myUserApprovalStatus != approvers.notApprover && ! currentPermissionData.CanEdit)
                                {
                                    myDmsMenuItems.AddRange(GetMenuItemsApproveDecline(myDmsContentItem.contentType, myUserApprovalStatus,myDmsContentItem.status));
                                }
                            }
                            else if ((UserPermissions & ContentAPI.userPermissions.Admin) == ContentAPI.userPermissions.Admin)
                            {
                                myDmsMenuItems.AddRange(GetMenuItemsView(myDmsContentItem.contentType));
                                if (myUserApprovalStatus != approvers.notApprover)
                                {
                                    CanUserEditSumbit();
                                }
                                if (IsUserContentSubmitter() || myUserApprovalStatus != approvers.notApprover)
                                {
                                    myDmsMenuItems.AddRange(GetMenuItemsEdit(myDmsContentItem.contentType, myDmsContentItem.status));
                                }
                                // Admin approvers get approve and decline whether or not they have
                                // edit permission.
                                if (myUserApprovalStatus != approvers.notApprover)
                                {
                                    myDmsMenuItems.AddRange(GetMenuItemsApproveDecline(myDmsContentItem.contentType, myUserApprovalStatus,myDmsContentItem.status));
                                }
                            }
                            break;
                        // Content waiting for its go-live date. View items are always added, and
                        // edit items are added for the Edit flag or for admins. Nothing else is
                        // offered.
                        case Jallavik.Cms.Workarea.Dms.dmsContentItemStatus.pendingGoLiveDate:
                            if ((UserPermissions & ContentAPI.userPermissions.Admin) != ContentAPI.userPermissions.Admin)
                            {
                                myDmsMenuItems.AddRange(GetMenuItemsView(myDmsContentItem.contentType));
                                if ((UserPermissions & ContentAPI.userPermissions.Edit) == ContentAPI.userPermissions.Edit)
                                {
                                    myDmsMenuItems.AddRange(GetMenuItemsEdit(myDmsContentItem.contentType, myDmsContentItem.status));
                                }
                            }
                            else if ((UserPermissions & ContentAPI.userPermissions.Admin) == ContentAPI.userPermissions.Admin)
                            {
                                myDmsMenuItems.AddRange(GetMenuItemsView(myDmsContentItem.contentType));
                                myDmsMenuItems.AddRange(GetMenuItemsEdit(myDmsContentItem.contentType, myDmsContentItem.status));
                            }
                            break;
                        // Content marked for deletion. Approvers get the items from
                        // GetMenuItemsApproveDecline, where a last approver receives Delete
                        // instead of Publish. Admins who are the content's current user also get
                        // edit items.
                        case Jallavik.Cms.Workarea.Dms.dmsContentItemStatus.markedForDeletion:
                            myUserApprovalStatus = IsUserApprover();
                            if ((UserPermissions & ContentAPI.userPermissions.Admin) != ContentAPI.userPermissions.Admin)
                            {
                                myDmsMenuItems.AddRange(GetMenuItemsView(myDmsContentItem.contentType));
                                if (myUserApprovalStatus != approvers.notApprover)
                                {
                                    CanUserEditSumbit();
                                    myDmsMenuItems.AddRange(GetMenuItemsApproveDecline(myDmsContentItem.contentType, myUserApprovalStatus,myDmsContentItem.status));
                                }
                            }
                            else
                            {
                                myDmsMenuItems.AddRange(GetMenuItemsView(myDmsContentItem.contentType));
                                if (IsUserContentSubmitter())
                                {
                                    myDmsMenuItems.AddRange(GetMenuItemsEdit(myDmsContentItem.contentType, myDmsContentItem.status));
                                }
                                if (myUserApprovalStatus != approvers.notApprover)
                                {
                                    CanUserEditSumbit();
                                    myDmsMenuItems.AddRange(GetMenuItemsApproveDecline(myDmsContentItem.contentType, myUserApprovalStatus,myDmsContentItem.status));
                                }
                            }
                            break;
                        // Content awaiting associated tasks. The non-admin branch follows the
                        // checked-in pattern without submit or publish. The admin branch adds no
                        // delete item.
                        case Jallavik.Cms.Workarea.Dms.dmsContentItemStatus.awaitingCompletionOfAssociatedTasks:
                            if ((UserPermissions & ContentAPI.userPermissions.Admin) != ContentAPI.userPermissions.Admin)
                            {
                                myDmsMenuItems.AddRange(GetMenuItemsView(myDmsContentItem.contentType));
                                if ((UserPermissions & ContentAPI.userPermissions.Edit) == ContentAPI.userPermissions.Edit)
                                {
                                    myDmsMenuItems.AddRange(GetMenuItemsEdit(myDmsContentItem.contentType, myDmsContentItem.status));
                                }
                                if ((UserPermissions & ContentAPI.userPermissions.Delete) == ContentAPI.userPermissions.Delete)
                                {
                                    if (!(ContentType == (int)EkEnumeration.CMSContentType.CatalogEntry && m_ContentApi.EkContentRef.IsOrdered(ContentId)))
                                    {
                                        myDmsMenuItems.Add(GetMenuItemDelete());
                                    }
                                }
                            }
                            else if ((UserPermissions & ContentAPI.userPermissions.Admin) == ContentAPI.userPermissions.Admin)
                            {
                                myDmsMenuItems.AddRange(GetMenuItemsView(myDmsContentItem.contentType));
                                myDmsMenuItems.AddRange(GetMenuItemsEdit(myDmsContentItem.contentType, myDmsContentItem.status));
                            }
                            break;
                        // Content pending deletion offers view items only, to every user.
                        case Jallavik.Cms.Workarea.Dms.dmsContentItemStatus.pendingDeletion:
                            myDmsMenuItems.AddRange(GetMenuItemsView(myDmsContentItem.contentType));
                            break;
                        // Status values without a case produce an empty menu.
                        default:
                            break;
                    }
                }
            }
            else
            {
                // When the content cannot be loaded, an empty content item with no id or title
                // carries the empty menu, so the serialized document still has a content element.
                myDmsContentItem = new dmsContentItem();
            }
            // The sort key is group plus order added as integers, not compared as a pair.
            // Examples: View 100+1 = 101, Edit 100+2 = 102, Distribute 150+1 = 151, Sync 180+1 =
            // 181, Check In 200+1 = 201, Update from DxH 600+0 = 600, Delete 600+1 = 601.
            // List.Sort is not stable, so items with equal sums can come out in either order. A
            // null group or order converts to 0.
            myDmsMenuItems.Sort(delegate(dmsMenuItem m1, dmsMenuItem m2) 
                { 

                int firstMenuValue = Convert.ToInt32(m1.group) + Convert.ToInt32(m1.order);
                int secondMenuValue = Convert.ToInt32(m2.group) + Convert.ToInt32(m2.order);

                return firstMenuValue.CompareTo(secondMenuValue); 
                });
            // The sorted array becomes the item list of the content item, and the serializer
            // writes the items in this order.
            myDmsContentItem.dmsMenuItem = myDmsMenuItems.ToArray();
            myDmsMenu.dmsContentItem = myDmsContentItem;
            return myDmsMenu;
        }

        /// <summary>
        /// Builds the approval pair. The first item depends on the approver level and the status,
        /// and the second is always Decline. A next approver gets Approve. A last approver, who can
        /// both approve and publish, gets Delete for content marked for deletion and Submit or
        /// Publish otherwise. Approve and Decline both use group 400, giving sort keys 401 and 402.
        /// </summary>
        private List<dmsMenuItem> GetMenuItemsApproveDecline(string contentType, approvers userApprovalStatus, dmsContentItemStatus contentStatus)
        {
            List<dmsMenuItem> myMenuItems = new List<dmsMenuItem>();
            dmsMenuItem myMenuItem;
            ContentAPI myContentApi = new ContentAPI();
            ApprovalData[] approvalInfo = null;
            bool uCanEditSubmit = false;
            // pullapproval is true only for submitted or marked-for-deletion content, and only
            // after CanUserEditSumbit has set UserCanEditSubmit. Every other status sends "false".
            if (contentStatus == dmsContentItemStatus.submittedForApproval || contentStatus == dmsContentItemStatus.markedForDeletion)
            {
                if (UserCanEditSubmit)
                    uCanEditSubmit = true;
            }
            String pullApprovalValue = uCanEditSubmit.ToString().ToLower();

            // For catalog entries, a last approver is treated as a next approver when the final
            // entry of the current approval chain is flagged as current approver. That user then
            // gets Approve instead of a direct publish or delete. approvalInfo is fetched only
            // here and stays null for other types.
            if (ContentType == (int)EkEnumeration.CMSContentType.CatalogEntry)
            {
                approvalInfo = myContentApi.GetCurrentApprovalInfoByID(ContentId);
                if (userApprovalStatus == approvers.lastApprover && approvalInfo != null && approvalInfo.Length > 0 && approvalInfo[approvalInfo.Length - 1].IsCurrentApprover)
                    userApprovalStatus = approvers.nextApprover;
            }
            if (userApprovalStatus == approvers.nextApprover)
            {
                myMenuItem = new dmsMenuItem();
                // A next approver on a catalog entry marked for deletion gets an item typed Delete
                // and labeled with the approval delete message. Its link is still the approve
                // action below.
                if (contentStatus == dmsContentItemStatus.markedForDeletion && ContentType == (int)EkEnumeration.CMSContentType.CatalogEntry)
                {
                    myMenuItem.menuItemType = dmsMenuItemMenuItemType.DmsMenuDelete;
                    myMenuItem.label = MessageHelper.GetMessage("approvals:lbl publish msg (delete)");
                }
                else
                {
                    myMenuItem.menuItemType = dmsMenuItemMenuItemType.DmsMenuApprove;
                    myMenuItem.label = MessageHelper.GetMessage(Enum.GetName(typeof(dmsMenuItemMenuItemType), dmsMenuItemMenuItemType.DmsMenuApprove));
                }
                myMenuItem.group = "400";
                myMenuItem.order = "1";
                // Under advanced workflow, Approve opens a comment dialog through script instead
                // of posting the action URL.
                if (IsAdvancedWorkflow)
                {
                    myMenuItem.href = "#";
                    myMenuItem.onclick = "openApprovalCommentDialog(" + m_ContentId.ToString() + ");";
                }
                else
                {
                    myMenuItem.href = myContentApi.ApplicationPath + "DmsMenu/menuActions/MenuActions.aspx?action=approve&contentId=" + ContentId + "&LangType=" + ContentLanguage + "&folderId=" + FolderId + "&redirectBack=true&menuType=" + MenuType.ToString();
                    myMenuItem.onclick = "Jallavik.DMSMenu.MenuAction(this.href);Jallavik.DMSMenu.DestroyMenu();return false;";
                }
                myMenuItems.Add(myMenuItem);
            }
            else
            {
                if (contentStatus == dmsContentItemStatus.markedForDeletion)
                {
                    if(ContentType == (int)EkEnumeration.CMSContentType.CatalogEntry)
                    {
                        // A last approver may delete a catalog entry directly only when the entry
                        // has no orders and no approval chain is in progress, meaning approvalInfo
                        // is null or empty.
                        if(! m_ContentApi.EkContentRef.IsOrdered(ContentId) && (approvalInfo==null || approvalInfo.Length==0))
                            myMenuItems.Add(GetMenuItemDelete());
                    }
                    else
                        myMenuItems.Add(GetMenuItemDelete());
                }
                else
                {
                    myMenuItems.Add(GetMenuItemSubmitPublish());
                }
            }
            myMenuItem = new dmsMenuItem();
            myMenuItem.menuItemType = dmsMenuItemMenuItemType.DmsMenuDecline;
            myMenuItem.label = MessageHelper.GetMessage(Enum.GetName(typeof(dmsMenuItemMenuItemType), (dmsMenuItemMenuItemType.DmsMenuDecline)));
            myMenuItem.group = "400";
            myMenuItem.order = "2";
            // The back_origurl value is encoded in advance with %3d and %26 so it travels as one
            // parameter; for folder 12 it decodes to action=ViewContentByCategory&id=12.
            // officeInstalled comes from bool.ToString and appears as True or False, while
            // pullapproval was lowercased.
            myMenuItem.href = myContentApi.ApplicationPath + "DmsMenu/menuActions/DeclineContent.aspx?LangType" + "=" + ContentLanguage +
                "&contentId" + "=" + ContentId +
                "&folderId" + "=" + FolderId +
                "&back_file" + "=" + "content.aspx" +
                "&back_action" + "=" + "View" +
                "&back_folder_id" + "=" + FolderId +
                "&back_id" + "=" + ContentId +
                "&back_callerpage" + "=" + "content.aspx" +
                "&back_origurl" + "=" + "action" + "%3d" + "ViewContentByCategory" +
                "%26id" + "%3d" + FolderId +
                "&back_LangType" + "=" + ContentLanguage +
                "&officeInstalled" + "=" + CreateIESpecificMenu +
                "&pullapproval" + "=" + pullApprovalValue +
                "&TaxonomyId=" + TaxonomyOverrideId;
            myMenuItems.Add(myMenuItem);

            return myMenuItems;
        }

        /// <summary>
        /// The non-forced check-in, used when the current user holds the checkout.
        /// </summary>
        private dmsMenuItem GetMenuItemCheckIn()
        {
            return GetMenuItemCheckIn(false);
        }

        /// <summary>
        /// Both forms post the same checkin action URL. force changes only the item type, the label
        /// and the script: ForceCheckIn receives the confirmation message text before it acts. Both
        /// forms sort at 200+1 = 201.
        /// </summary>
        private dmsMenuItem GetMenuItemCheckIn(bool force)
        {
            ContentAPI myContetnApi = new ContentAPI();
            dmsMenuItem myMenuItem = new dmsMenuItem();
            if (force)
            {
                myMenuItem.menuItemType = dmsMenuItemMenuItemType.DmsMenuForceCheckIn;
                myMenuItem.label = MessageHelper.GetMessage(Enum.GetName(typeof(dmsMenuItemMenuItemType), dmsMenuItemMenuItemType.DmsMenuForceCheckIn));
                myMenuItem.group = "200";
                myMenuItem.order = "1";
                myMenuItem.href = myContetnApi.ApplicationPath + "DmsMenu/menuActions/MenuActions.aspx?action=checkin&contentId=" + ContentId +
                                                    "&LangType=" + ContentLanguage + "&folderId=" + FolderId + "&redirectBack=true&menuType=" + MenuType.ToString()+"&currentpage="+ currentPage;
                myMenuItem.onclick = "Jallavik.DMSMenu.ForceCheckIn(this.href, '" + MessageHelper.GetMessage("DmsMenuForceCheckInMessage") + "');Jallavik.DMSMenu.DestroyMenu();return false;";
            }
            else
            {
                myMenuItem.menuItemType = dmsMenuItemMenuItemType.DmsMenuCheckIn;
                myMenuItem.label = MessageHelper.GetMessage(Enum.GetName(typeof(dmsMenuItemMenuItemType), dmsMenuItemMenuItemType.DmsMenuCheckIn));
                myMenuItem.group = "200";
                myMenuItem.order = "1";
                myMenuItem.href = myContetnApi.ApplicationPath + "DmsMenu/menuActions/MenuActions.aspx?action=checkin&contentId=" + ContentId +
                                                    "&LangType=" + ContentLanguage + "&folderId=" + FolderId + "&redirectBack=true&menuType=" + MenuType.ToString()+"&currentpage="+ currentPage;
                myMenuItem.onclick = "Jallavik.DMSMenu.MenuAction(this.href);Jallavik.DMSMenu.DestroyMenu();return false;";
            }
            return myMenuItem;
        }

        /// <summary>
        /// Copy places the content id and title into a client-side buffer. Both values are escaped
        /// with JavaScriptStringEncode because they sit inside single-quoted script literals, where
        /// a quote in a title would otherwise end the literal. Sort key 501.
        /// </summary>
        private dmsMenuItem GetMenuItemCopy(dmsContentItem myDmsContentItem)
        {
            ContentAPI myContentApi = new ContentAPI();
            dmsMenuItem myMenuItem = new dmsMenuItem();
            myMenuItem.menuItemType = dmsMenuItemMenuItemType.DmsMenuCopy;
            myMenuItem.label = MessageHelper.GetMessage(Enum.GetName(typeof(dmsMenuItemMenuItemType), dmsMenuItemMenuItemType.DmsMenuCopy));
            myMenuItem.group = "500";
            myMenuItem.order = "1";
            myMenuItem.onclick = "CopyToBuffer('" + HttpUtility.JavaScriptStringEncode(myDmsContentItem.id) + "', '" + HttpUtility.JavaScriptStringEncode(myDmsContentItem.title) + "');Jallavik.DMSMenu.DestroyMenu();return false;";
            myMenuItem.href = "#";
            return myMenuItem;
        }

        /// <summary>
        /// Distribute opens the distribution wizard for this content in a 640×480 modal iframe.
        /// Group 150 puts it at 151, after the view and edit items.
        /// </summary>
        private dmsMenuItem GetMenuItemDistribute()
        {
            ContentAPI myContentApi = new ContentAPI();
            dmsMenuItem myMenuItem = new dmsMenuItem();
            myMenuItem.menuItemType = dmsMenuItemMenuItemType.DmsMenuDistribute;
            myMenuItem.label = MessageHelper.GetMessage(Enum.GetName(typeof(dmsMenuItemMenuItemType), dmsMenuItemMenuItemType.DmsMenuDistribute));
            myMenuItem.group = "150";
            myMenuItem.order = "1";
            // The wizard URL is written with &amp; separators inside the script string.
            myMenuItem.onclick = string.Format("ektb_show('Distribution Wizard', '{0}Community/DistributionWizard/DistributionWizardChooseAction.aspx?OriginalContentID={1}&amp;EkTB_iframe=true&amp;width=640&amp;height=480&amp;modal=true', false);Jallavik.DMSMenu.DestroyMenu();return false;", myContentApi.ApplicationPath, ContentId);
            myMenuItem.href = "#";
            return myMenuItem;
        }

        /// <summary>
        /// Delete has three forms, tried in order. Content mapped to an external connection opens a
        /// mapping-delete dialog. Content under advanced workflow opens either the workflow delete
        /// dialog or a cannot-delete dialog, depending on rights. All other content asks for
        /// confirmation and posts the delete action. Group 600 order 1 gives sort key 601.
        /// </summary>
        private dmsMenuItem GetMenuItemDelete()
        {
            DxHMappingData myDxHMapping=null;

            // GetMapping returns an empty mapping object when no mapping exists, so the Connection
            // test below is what separates mapped from unmapped content.
            myDxHMapping = GetMapping(EkEnumeration.CMSObjectTypes.Content, ContentId, ContentLanguage);

            dmsMenuItem myMenuItem = new dmsMenuItem();
            ContentAPI myContentApi = new ContentAPI();
            Jallavik.Cms.Common.EkMessageHelper HelperObject = myContentApi.EkMsgRef;
            string confirmDelete = HelperObject.GetMessage("js: confirm content delete");
            myMenuItem.menuItemType = dmsMenuItemMenuItemType.DmsMenuDelete;
            myMenuItem.label = MessageHelper.GetMessage(Enum.GetName(typeof(dmsMenuItemMenuItemType), dmsMenuItemMenuItemType.DmsMenuDelete));
            myMenuItem.group = "600";
            myMenuItem.order = "1";

            // A mapping with a connection leads to the mapping-delete dialog unless its adapter
            // matches the name in the comparison. Such mappings fall through to the workflow or
            // plain delete forms.
            if (myDxHMapping != null && myDxHMapping.Connection != null && myDxHMapping.Adapter != "SharePoint")
            {
                myMenuItem.href = myContentApi.ApplicationPath + "DxH/DeleteDxHMap.aspx?trigger=DMSMenu&action=deleteForm&formid=" + ContentId.ToString() + "&lang=" + ContentLanguage.ToString();
                myMenuItem.onclick = " $jallavik('#iframeDxhDeleteMappingDMS').attr('src','" + myMenuItem.href + "'); $jallavik('#viewfolder_dxhDeleteMappingDMS_Dialog_uxDialogControl').dialog('open'); return false;";
            }
            else if (IsAdvancedWorkflow)      
            {
                var objReqInfo = myContentApi.RequestInformationRef;
                var objUserGroup = Jallavik.Cms.ObjectFactory.GetUserGroup(objReqInfo);
                var objUserManager = Jallavik.Cms.ObjectFactory.GetPermissionManager(objReqInfo);

                bool blnIsAdmin = false;

                // Delete rights come from the folder when the content inherits its permissions,
                // and from the content itself otherwise.
                var currentUserDeletePermission = m_ContentData.IsPermissionsInherited
                ? objUserManager.GetUserPermissionForFolder(objReqInfo.UserId, FolderId, ContentLanguage)
                : objUserManager.GetUserPermissionForContent(objReqInfo.UserId, ContentId, ContentLanguage);

                blnIsAdmin = currentUserDeletePermission.CanDelete;

                // The workflow delete dialog is offered for the content workflow admin role together
                // with delete rights, membership in the administrators group, or the internal admin
                // caller. Everyone else gets the cannot-delete dialog.
                if ((myContentApi.IsARoleMember((long)EkEnumeration.CmsRoleIds.ContentWorkflowAdmin, objReqInfo.UserId, true) && blnIsAdmin != false) || objUserGroup.IsUserInGroup(objReqInfo.UserId, (long)EkEnumeration.CmsUserGroupIds.Administrators) || objReqInfo.CallerId == EkConstants.InternalAdmin)
                {
                    string strJs;
                    strJs = "OpenAdvancedWorkflowDeleteDialog(this.href, " + ContentId + "," + FolderId + "," + ContentLanguage + "); return false;";
                    // The href is a folder-listing link. The script hands it to the dialog as
                    // this.href and returns false, so the browser does not follow the link.
                    myMenuItem.href = myContentApi.ApplicationPath + "content.aspx?action=viewcontentbycategory&id=" + FolderId + " &contentid=" + ContentId + "&form_id=0&LangType=" + ContentLanguage;
                    myMenuItem.onclick = strJs;
                }
                else
                {
                    // No href is set on this path, so the item carries only the script.
                    myMenuItem.onclick = "OpenCanNotDeleteDialog(); return false;";
                }

            }
            else
            {
                myMenuItem.href = myContentApi.ApplicationPath + "DmsMenu/menuActions/MenuActions.aspx?action=delete&contentId=" + ContentId +
                                                    "&LangType=" + ContentLanguage + "&folderId=" + FolderId + "&redirectBack=true&menuType=" + MenuType.ToString();
                myMenuItem.onclick = "if (Jallavik.DMSMenu.ConfirmDelete('" + confirmDelete + "')) return Jallavik.DMSMenu.MenuAction(this.href); else return false;";
            }
            return myMenuItem;
        }

        /// <summary>
        /// Looks up the mapping for one object by object type, id and language, takes the first
        /// match, and loads the full record by its mapping id. With no match it returns the empty
        /// object created at the start.
        /// </summary>
        private DxHMappingData GetMapping(EkEnumeration.CMSObjectTypes objectType, long objectId, int languageId)
        {
            var manager = new DxHMappingManager();
            var mappingData = new DxHMappingData();

            var criteria = new DxHCmsMappingCriteria();
            criteria.AddFilter(DxhCmsObjectMapProperty.ObjectType, Jallavik.Cms.Common.CriteriaFilterOperator.EqualTo, (int)objectType);
            criteria.AddFilter(DxhCmsObjectMapProperty.ObjectId, Jallavik.Cms.Common.CriteriaFilterOperator.EqualTo, objectId);
            criteria.AddFilter(DxhCmsObjectMapProperty.LanguageId, Jallavik.Cms.Common.CriteriaFilterOperator.EqualTo, languageId);

            var mappingListData = manager.GetCmsMappingList(criteria).FirstOrDefault();

            if (mappingListData != null)
            {
                mappingData = manager.GetItem(mappingListData.MappingId);
            }

            return mappingData;
        }

        /// <summary>
        /// Group 600 order 0 gives sort key 600, one place ahead of Delete at 601. The confirm
        /// script receives the action URL and decides whether to follow it.
        /// </summary>
        private dmsMenuItem GetMenuItemUpdateFromDxH()
        {
            dmsMenuItem myMenuItem = new dmsMenuItem();
            ContentAPI myContentApi = new ContentAPI();
            Jallavik.Cms.Common.EkMessageHelper HelperObject = myContentApi.EkMsgRef;
            string confirmUpdateFromDxH = HelperObject.GetMessage("js: confirm update from dxh");
            myMenuItem.menuItemType = dmsMenuItemMenuItemType.DmsMenuUpdateFromDxH;
            myMenuItem.label = MessageHelper.GetMessage(System.Enum.GetName(typeof(dmsMenuItemMenuItemType), dmsMenuItemMenuItemType.DmsMenuUpdateFromDxH));
            myMenuItem.group = "600";
            myMenuItem.order = "0";
            myMenuItem.href = myContentApi.ApplicationPath + "DmsMenu/menuActions/MenuActions.aspx?action=updatefromdxh&contentId=" + ContentId +
                                                "&LangType=" + ContentLanguage + "&folderId=" + FolderId + "&redirectBack=true&menuType=" + MenuType.ToString();
            myMenuItem.onclick = "Jallavik.DMSMenu.ConfirmUpdateFromDxH('" + myMenuItem.href + "'); return false;";

            return myMenuItem;

        }

        /// <summary>
        /// Returns Publish when the user may publish this content in its language, and Submit
        /// otherwise. Both sort at 202. A Publish item is blocked by an alert while required
        /// metadata, category or manual alias is still missing.
        /// </summary>
        private dmsMenuItem GetMenuItemSubmitPublish()
        {
            dmsMenuItem myMenuItem = new dmsMenuItem();
            PermissionData myPermissionData = new PermissionData();
            // Permissions are loaded with the request language set to the content language. The
            // previous language is restored afterwards, even if loading throws.
            UsingLanguage(m_ContentApi.RequestInformationRef, ContentLanguage, () =>
            {
                myPermissionData = m_ContentApi.LoadPermissions(ContentId, "content", ContentAPI.PermissionResultType.Content);
            });

            if (myPermissionData.CanPublish)
            {
                bool MetadataOn = false;
                bool CategoryOn = false;
                bool AliasOn = false;
                String ValidationMessage = string.Empty;

                myMenuItem.menuItemType = dmsMenuItemMenuItemType.DmsMenuPublish;
                myMenuItem.label = MessageHelper.GetMessage(Enum.GetName(typeof(dmsMenuItemMenuItemType), dmsMenuItemMenuItemType.DmsMenuPublish));
                myMenuItem.group = "200";
                myMenuItem.order = "2";
                myMenuItem.href = m_ContentApi.ApplicationPath + "DmsMenu/menuActions/MenuActions.aspx?action=publish&contentId=" + ContentId + "&LangType=" + ContentLanguage + "&folderId=" + FolderId + "&redirectBack=true&menuType=" + MenuType.ToString() + "&currentpage=" + currentPage;
                // Sets each of the three flags when that item is still required before publishing.
                // When all three are false, publishing can go ahead.
                m_ContentApi.EkContentRef.ValidateMetaDataTaxonomyAndAlias(FolderId, ContentId, ContentLanguage, ref MetadataOn, ref CategoryOn, ref AliasOn);
                if ((!MetadataOn && !CategoryOn && !AliasOn))
                    myMenuItem.onclick = "return Jallavik.DMSMenu.MenuAction(this.href);";
                else
                {
                    // The message depends on which flags are set. All three select the combined
                    // message, any two select the matching pair message, and a single flag selects
                    // its own message. For example, MetadataOn true, CategoryOn false and AliasOn
                    // true select the meta and manual alias message. The final else is reached
                    // only when CategoryOn alone is set.
                    if (MetadataOn && CategoryOn != false && AliasOn != false)
                        ValidationMessage = MessageHelper.GetMessage("validate meta and manualalias and category required");
                    else if (MetadataOn && CategoryOn != false && AliasOn == false)
                        ValidationMessage = MessageHelper.GetMessage("validate meta and category required");
                    else if (MetadataOn && CategoryOn == false && AliasOn != false)
                        ValidationMessage = MessageHelper.GetMessage("validate meta and manualalias required");
                    else if (MetadataOn == false && CategoryOn != false && AliasOn != false)
                        ValidationMessage = MessageHelper.GetMessage("validate manualalias and category required");
                    else if (MetadataOn)
                        ValidationMessage = MessageHelper.GetMessage("validate meta required");
                    else if (AliasOn)
                        ValidationMessage = MessageHelper.GetMessage("validate manualalias required");
                    else
                        ValidationMessage = MessageHelper.GetMessage("validate category required");

                    // The message goes into a single-quoted alert, and returning false keeps the
                    // browser from following the link.
                    myMenuItem.onclick = "alert('" + ValidationMessage + "');return false;";
                }
            }
            else
            {
                myMenuItem.menuItemType = dmsMenuItemMenuItemType.DmsMenuSubmit;
                myMenuItem.label = MessageHelper.GetMessage(Enum.GetName(typeof(dmsMenuItemMenuItemType), dmsMenuItemMenuItemType.DmsMenuSubmit));
                myMenuItem.group = "200";
                myMenuItem.order = "2";
                myMenuItem.href = m_ContentApi.ApplicationPath + "DmsMenu/menuActions/MenuActions.aspx?action=submit&contentId=" + ContentId + "&LangType=" + ContentLanguage + "&folderId=" + FolderId + "&redirectBack=true&menuType=" + MenuType.ToString() + "&currentpage=" + currentPage;
                myMenuItem.onclick = "return Jallavik.DMSMenu.MenuAction(this.href);";
            }
            return myMenuItem;
        }

        /// <summary>
        /// Builds edit-related items for the type string read from the loaded content: "1" to "4",
        /// "101", "3333", and every other value. Within each case, the menu type picks workarea
        /// pages, community dialog boxes or taxonomy pop-up windows. Asset types outside community
        /// menus that are not checked out also get Check Out and Save As, sorted at 301.
        /// </summary>
        private List<dmsMenuItem> GetMenuItemsEdit(string contentType, dmsContentItemStatus contentStatus)
        {
            List<dmsMenuItem> myMenuItems = new List<dmsMenuItem>();
            dmsMenuItem myMenuItem;
            ContentAPI myContentApi = new ContentAPI();
            bool uCanEditSubmit = false;
            // pullapproval follows the same rule as in GetMenuItemsApproveDecline.
            if (contentStatus == dmsContentItemStatus.submittedForApproval || contentStatus == dmsContentItemStatus.markedForDeletion)
            {
                if (UserCanEditSubmit)
                    uCanEditSubmit = true;
            }
            String pullApprovalValue = uCanEditSubmit.ToString().ToLower();

            switch (contentType)
            {
                case "1":
                case "2":
                case "3":
                case "4":
                    myMenuItem = new dmsMenuItem();
                    myMenuItem.menuItemType = dmsMenuItemMenuItemType.DmsMenuEdit;
                    myMenuItem.label = MessageHelper.GetMessage(Enum.GetName(typeof(dmsMenuItemMenuItemType), dmsMenuItemMenuItemType.DmsMenuEdit));
                    myMenuItem.group = "100";
                    myMenuItem.order = "2";
                    switch (MenuType)
                    {
                        case jallavikDmsMenuMenuType.Workarea:
                            // Page-builder pages in the workarea get two items. Edit Layout (sort
                            // key 103) opens the live page in edit mode, and the main item is
                            // retyped as Edit Properties (102) and points at the properties form.
                            if ((ContentType == 1) && (ContentSubType == EkEnumeration.CMSContentSubtype.PageBuilderData ||
                                ContentSubType == EkEnumeration.CMSContentSubtype.PageBuilderMasterData))
                            {
                                dmsMenuItem myMenuItem2 = new dmsMenuItem();
                                myMenuItem2.menuItemType = dmsMenuItemMenuItemType.DmsMenuEditLayout;
                                myMenuItem2.label = MessageHelper.GetMessage(Enum.GetName(typeof(dmsMenuItemMenuItemType), dmsMenuItemMenuItemType.DmsMenuEditLayout));
                                myMenuItem2.group = "100";
                                myMenuItem2.order = "3";
                                string siteUrl=string.Empty;
                                m_refContent = m_ContentApi.EkContentRef;
                                
                                // On a staging server with multiple domains enabled, when the
                                // folder's staging domain differs from its production domain, the
                                // layout link is made absolute on the staging domain using the
                                // current request's scheme. Otherwise it stays relative to the
                                // site.
                                if (m_ContentApi.RequestInformationRef.IsStaging
                                  && EkFunctions.GetConfigBoolean("ek_allowMultipleDomain", false)
                                  && !string.IsNullOrEmpty(FolderData.DomainStaging)
                                  && FolderData.DomainStaging != FolderData.DomainProduction)
                                {
                                    siteUrl = HttpContext.Current.Request.Url.Scheme + "://" + FolderData.DomainStaging;
                                    myMenuItem2.href = siteUrl + myContentApi.SitePath + m_ContentData.Quicklink; 
                                }
                                else
                                {
                                    myMenuItem2.href = myContentApi.SitePath + m_ContentData.Quicklink;
                                }                         
                                // Appends the page-builder flag with "?" or "&" depending on
                                // whether a query already exists, so "page.aspx?id=5" becomes
                                // "page.aspx?id=5&jallavikPageBuilderEdit=true". LangType is added
                                // only if absent.
                                myMenuItem2.href += myMenuItem2.href.Contains("?") ? "&jallavikPageBuilderEdit=true" : "?jallavikPageBuilderEdit=true";
                                // LangType comes from the loaded content's language, not from the
                                // ContentLanguage given to the constructor.
                                myMenuItem2.href += myMenuItem2.href.Contains("LangType") ? "" : "&LangType=" + m_ContentData.LanguageId;
                                myMenuItem2.onclick = "window.open(this.href, 'EditPage');Jallavik.DMSMenu.DestroyMenu();return false;";
                                myMenuItems.Add(myMenuItem2);
                                myMenuItem.menuItemType = dmsMenuItemMenuItemType.DmsMenuEditProperties;
                                myMenuItem.label = MessageHelper.GetMessage(Enum.GetName(typeof(dmsMenuItemMenuItemType), dmsMenuItemMenuItemType.DmsMenuEditProperties));
                                myMenuItem.href = myContentApi.ApplicationPath + "edit.aspx?menuItemType=EditProperties&menuType=" + MenuType.ToString() + "&close=false&LangType=" + ContentLanguage + "&id=" + ContentId +
                                                  "&type=update&back_file=content.aspx&back_action=View&back_folder_id=" + FolderId +
                                                  "&back_id=" + ContentId + GetBackQSParams("edit.aspx", FolderId) + "&back_LangType=" + ContentLanguage + "&officeInstalled=" + CreateIESpecificMenu +
                                                  "&pullapproval=" + pullApprovalValue + (TaxonomyOverrideId == 0 ? "" : "&TaxonomyId=" + TaxonomyOverrideId);
                            }

                            else if (ContentType == 1 && ContentSubType == EkEnumeration.CMSContentSubtype.WebEvent)
                            {
                                // For web events the main item keeps the Edit type and opens the
                                // folder's content view with editEvent set to
                                // folder~content~language. For folder 12, content 34 and language
                                // 1033 that is 12~34~1033.
                                myMenuItem.href = myContentApi.ApplicationPath + "content.aspx?close=false&action=viewcontentbycategory&rnd=8&LangType=" + ContentLanguage + "&id=" + FolderId +
                                      "&editEvent=" + FolderId + "~" + ContentId + "~" + ContentLanguage +
                                      "&type=update&back_file=content.aspx&back_action=View&back_folder_id=" + FolderId +
                                      "&back_id=" + ContentId + GetBackQSParams("edit.aspx", FolderId) + "&back_LangType=" + ContentLanguage;
                                // This item is typed Edit Properties but links to the standard
                                // edit form. It gets no group or order, so both convert to 0, and
                                // its sort key of 0 places it ahead of every other item.
                                dmsMenuItem myMenuItem2 = new dmsMenuItem();
                                myMenuItem2.href = myContentApi.ApplicationPath + "edit.aspx?menuItemType=Edit&menuType=" + MenuType.ToString() + "&close=false&LangType=" + ContentLanguage + "&id=" + ContentId +
                                      "&type=update&back_file=content.aspx&back_action=View&back_folder_id=" + FolderId +
                                      "&back_id=" + ContentId + GetBackQSParams("edit.aspx", FolderId) + "&back_LangType=" + ContentLanguage + "&officeInstalled=" + CreateIESpecificMenu +
                                      "&pullapproval=" + pullApprovalValue + (TaxonomyOverrideId == 0 ? "" : "&TaxonomyId=" + TaxonomyOverrideId);
                                myMenuItem2.menuItemType = dmsMenuItemMenuItemType.DmsMenuEditProperties;
                                myMenuItem2.label = MessageHelper.GetMessage(Enum.GetName(typeof(dmsMenuItemMenuItemType), dmsMenuItemMenuItemType.DmsMenuEditProperties));
                                myMenuItems.Add(myMenuItem2);
                            }
                            else
                            {
                                myMenuItem.href = myContentApi.ApplicationPath + "edit.aspx?menuItemType=Edit&menuType=" + MenuType.ToString() + "&close=false&LangType=" + ContentLanguage + "&id=" + ContentId +
                                "&type=update&back_file=content.aspx&back_action=View&back_folder_id=" + FolderId + "&folderid=" + FolderId +
                                "&back_id=" + ContentId + GetBackQSParams("edit.aspx", FolderId) + "&back_LangType=" + ContentLanguage + "&officeInstalled=" + CreateIESpecificMenu +
                                "&pullapproval=" + pullApprovalValue + (TaxonomyOverrideId == 0 ? "" : "&TaxonomyId=" + TaxonomyOverrideId);
                                // On this path ContentType is not 1, but the subtype can still be
                                // a web event. In that case the same edit link is labeled Edit
                                // Properties.
                                if (ContentSubType == EkEnumeration.CMSContentSubtype.WebEvent)
                                {
                                    myMenuItem.menuItemType = dmsMenuItemMenuItemType.DmsMenuEditProperties;
                                    myMenuItem.label = MessageHelper.GetMessage(Enum.GetName(typeof(dmsMenuItemMenuItemType), dmsMenuItemMenuItemType.DmsMenuEditProperties));
                                }
                            }
                            break;
                        case jallavikDmsMenuMenuType.CommunityGroup:
                        case jallavikDmsMenuMenuType.CommunityUser:
                        case jallavikDmsMenuMenuType.Favorites:
                            // Community menus: page-builder pages get Edit Layout plus an Edit
                            // Properties window with a fixed back link to the folder listing.
                            // Other content is edited in a modal dynamic box.
                            if (ContentType == 1 && (ContentSubType == EkEnumeration.CMSContentSubtype.PageBuilderData ||
                                ContentSubType == EkEnumeration.CMSContentSubtype.PageBuilderMasterData))
                            {
                                dmsMenuItem myMenuItem2 = new dmsMenuItem();
                                myMenuItem2.menuItemType = dmsMenuItemMenuItemType.DmsMenuEditLayout;
                                myMenuItem2.label = MessageHelper.GetMessage(Enum.GetName(typeof(dmsMenuItemMenuItemType), dmsMenuItemMenuItemType.DmsMenuEditLayout));
                                myMenuItem2.group = "100";
                                myMenuItem2.order = "3";
                                myMenuItem2.href = myContentApi.SitePath + m_ContentData.Quicklink;
                                myMenuItem2.href += myMenuItem2.href.Contains("?") ? "&jallavikPageBuilderEdit=true" : "?jallavikPageBuilderEdit=true";
                                myMenuItem2.onclick = "window.open(this.href, 'EditPage');Jallavik.DMSMenu.DestroyMenu();return false;";

                                myMenuItems.Add(myMenuItem2);
                                myMenuItem.menuItemType = dmsMenuItemMenuItemType.DmsMenuEditProperties;
                                myMenuItem.label = MessageHelper.GetMessage(Enum.GetName(typeof(dmsMenuItemMenuItemType), dmsMenuItemMenuItemType.DmsMenuEditProperties));
                                myMenuItem.href = myContentApi.ApplicationPath + "edit.aspx?menuItemType=EditProperties&menuType=" + MenuType.ToString() + "&close=false&LangType=" + ContentLanguage + "&id=" + ContentId +
                                                "&type=update&back_file=content.aspx&back_action=View&back_folder_id=" + FolderId +
                                                "&back_id=" + ContentId + "&back_callerpage=content.aspx&back_origurl=action%3dViewContentByCategory%26id%3d" + FolderId +
                                                "&back_LangType=" + ContentLanguage + "&officeInstalled=" + CreateIESpecificMenu +
                                                "&pullapproval=" + pullApprovalValue + (TaxonomyOverrideId == 0 ? "" : "&TaxonomyId=" + TaxonomyOverrideId);
                                myMenuItem.onclick = "window.open(this.href, 'EditProperties');Jallavik.DMSMenu.DestroyMenu();return false;";
                            }
                            else
                            {
                                // The dynamic box loads the membership edit form in a 640×480
                                // modal iframe. TaxonomyId is always sent here, even when it is 0.
                                myMenuItem.href = myContentApi.ApplicationPath + "membership_add_content.aspx?mode=edit&mode_id=" + ContentId + "&lang_id=" + ContentLanguage + "&TaxonomyId=" + TaxonomyOverrideId + "&type=update&prop=doc&dynamicbox=true&EkTB_iframe=true&height=480&width=640&modal=true";
                                myMenuItem.onclick = "ShowDynamicContentBox(this);Jallavik.DMSMenu.DestroyMenu();return false;";
                            }
                            break;
                        case jallavikDmsMenuMenuType.Taxonomy:
                            if (ContentType == 1 && (ContentSubType == EkEnumeration.CMSContentSubtype.PageBuilderData ||
                                ContentSubType == EkEnumeration.CMSContentSubtype.PageBuilderMasterData))
                            {
                                dmsMenuItem myMenuItem2 = new dmsMenuItem();
                                myMenuItem2.menuItemType = dmsMenuItemMenuItemType.DmsMenuEditLayout;
                                myMenuItem2.label = MessageHelper.GetMessage(Enum.GetName(typeof(dmsMenuItemMenuItemType), dmsMenuItemMenuItemType.DmsMenuEditLayout));
                                myMenuItem2.group = "100";
                                myMenuItem2.order = "3";
                                myMenuItem2.href = myContentApi.SitePath + m_ContentData.Quicklink;
                                myMenuItem2.href += myMenuItem2.href.Contains("?") ? "&jallavikPageBuilderEdit=true" : "?jallavikPageBuilderEdit=true";
                                myMenuItem2.onclick = "window.open(this.href, 'EditPage');Jallavik.DMSMenu.DestroyMenu();return false;";
                                myMenuItems.Add(myMenuItem2);

                                myMenuItem.menuItemType = dmsMenuItemMenuItemType.DmsMenuEditProperties;
                                myMenuItem.label = MessageHelper.GetMessage(Enum.GetName(typeof(dmsMenuItemMenuItemType), dmsMenuItemMenuItemType.DmsMenuEditProperties));
                                myMenuItem.href = myContentApi.ApplicationPath + "edit.aspx?menuItemType=EditProperties&menuType=" + MenuType.ToString() + "&close=false&LangType=" + ContentLanguage + "&id=" + ContentId +
                                                  "&type=update&back_file=content.aspx&back_action=View&back_folder_id=" + FolderId +
                                                  "&back_id=" + ContentId + GetBackQSParams("edit.aspx", FolderId) + "&back_LangType=" + ContentLanguage + "&officeInstalled=" + CreateIESpecificMenu +
                                                  "&pullapproval=" + pullApprovalValue + (TaxonomyOverrideId == 0 ? "" : "&TaxonomyId=" + TaxonomyOverrideId);
                                myMenuItem.onclick = "window.open(this.href, 'EditProperties');Jallavik.DMSMenu.DestroyMenu();return false;";
                            }
                            else
                            {
                                // Taxonomy menus: membership users edit through the membership
                                // form, and everyone else gets the full edit form with close=true.
                                if (myContentApi.RequestInformationRef.IsMembershipUser == 1)
                                {
                                    myMenuItem.href = myContentApi.ApplicationPath + "membership_add_content.aspx?mode=edit&mode_id=" + ContentId + "&lang_id=" + ContentLanguage + "&TaxonomyId=" + TaxonomyOverrideId;
                                }
                                else
                                {
                                    myMenuItem.href = myContentApi.ApplicationPath + "edit.aspx?menuItemType=Edit&menuType=" + MenuType.ToString() + "&close=true&LangType=" + ContentLanguage + "&id=" + ContentId +
                                                      "&type=update&back_file=content.aspx&back_action=View&back_folder_id=" + FolderId +
                                                      "&back_id=" + ContentId + GetBackQSParams("edit.aspx", FolderId) + "&back_LangType=" + ContentLanguage + "&officeInstalled=" + CreateIESpecificMenu +
                                                      "&pullapproval=" + pullApprovalValue + (TaxonomyOverrideId == 0 ? "" : "&TaxonomyId=" + TaxonomyOverrideId);

                                }
                                // Both taxonomy variants open in the same named window, Admin400,
                                // so repeated clicks reuse that window.
                                myMenuItem.onclick = "window.open(this.href, 'Admin400', 'location=0,status=1,scrollbars=1,resizable=1, width:900, height:580');return false;";
                            }
                            break;
                        default:
                            break;
                    }
                    myMenuItems.Add(myMenuItem);

                    // Community menus add a separate Edit Properties item (sort key 104) for the
                    // community document manager, except for web events.
                    if (IsDmsCommunityMenu() && ContentSubType != EkEnumeration.CMSContentSubtype.WebEvent)
                    {
                        myMenuItem = new dmsMenuItem();
                        myMenuItem.menuItemType = dmsMenuItemMenuItemType.DmsMenuEditProperties;
                        myMenuItem.label = MessageHelper.GetMessage(Enum.GetName(typeof(dmsMenuItemMenuItemType), dmsMenuItemMenuItemType.DmsMenuEditProperties));
                        myMenuItem.group = "100";
                        myMenuItem.order = "4";
                        switch (MenuType)
                        {
                            case jallavikDmsMenuMenuType.Workarea:
                            case jallavikDmsMenuMenuType.Taxonomy:
                                // Workarea and taxonomy menus open the document manager as a plain
                                // link. Community menus open it as a modal dynamic box.
                                myMenuItem.href = myContentApi.ApplicationPath + "community/ManageCommunityDocuments.aspx?LangType=" + ContentLanguage + "&id=" + ContentId + "&type=update&prop=doc";
                                break;
                            case jallavikDmsMenuMenuType.CommunityGroup:
                            case jallavikDmsMenuMenuType.CommunityUser:
                            case jallavikDmsMenuMenuType.Favorites:
                                myMenuItem.href = myContentApi.ApplicationPath + "community/ManageCommunityDocuments.aspx?LangType=" + ContentLanguage + "&id=" + ContentId + "&type=update&prop=doc&dynamicbox=true&EkTB_iframe=true&height=480&width=640&modal=true";
                                myMenuItem.onclick = "ShowDynamicContentBox(this);Jallavik.DMSMenu.DestroyMenu();return false;";
                                break;
                        }
                        myMenuItems.Add(myMenuItem);
                    }
                    break;
                case "101":
                    // Type 101 with the office-specific menu. Edit in Office (102) hands the
                    // script both an office link to the file and the EditOfficeAsset page URL.
                    // Edit Properties (105) then follows the menu type, and taxonomy sends
                    // membership users to the community document manager.
                    if (CreateIESpecificMenu)
                    {
                        AssetManagement.AssetManagementService officeAssetService = new AssetManagement.AssetManagementService();
                        Jallavik.ASM.AssetConfig.AssetData officeAsset = officeAssetService.GetAssetData(m_ContentData.AssetData.Id);
                        // The office file address is the folder base URL from GetFolderPath
                        // followed by the URL-encoded asset handle.
                        string officeFileURI = GetFolderPath(m_ContentData.FolderId) + EkFunctions.UrlEncode(officeAsset.Handle);
                        string editOfficeAssetUrl = myContentApi.ApplicationPath + "DmsMenu/menuActions/EditOfficeAsset.aspx?close=true&LangType=" + ContentLanguage + "&id=" + ContentId +
                                                    "&type=update&back_file=content.aspx&back_action=View&back_folder_id=" + FolderId +
                                                    "&back_id=" + ContentId + "&back_callerpage=content.aspx&back_origurl=action%3dViewContentByCategory%26id%3d" + FolderId +
                                                    "&back_LangType=" + ContentLanguage + "&officeInstalled=" + CreateIESpecificMenu +
                                                    "&pullapproval=" + pullApprovalValue;
                        myMenuItem = new dmsMenuItem();
                        myMenuItem.menuItemType = dmsMenuItemMenuItemType.DmsMenuEditInMicrosoftOffice;
                        myMenuItem.label = MessageHelper.GetMessage(Enum.GetName(typeof(dmsMenuItemMenuItemType), dmsMenuItemMenuItemType.DmsMenuEditInMicrosoftOffice));
                        myMenuItem.group = "100";
                        myMenuItem.order = "2";
                        // The office link is escaped for the single-quoted script literal, and the
                        // asset page URL gets executeActiveX=false appended.
                        myMenuItem.onclick = "return Jallavik.DMSMenu.EditMSOfficeFile('" + editOfficeAssetUrl + "&executeActiveX=false','" + HttpUtility.JavaScriptStringEncode(EkFunctions.GetOfficeLink(officeFileURI, false)) + "');";
                        myMenuItems.Add(myMenuItem);

                        myMenuItem = new dmsMenuItem();
                        myMenuItem.menuItemType = dmsMenuItemMenuItemType.DmsMenuEditProperties;
                        myMenuItem.label = MessageHelper.GetMessage(Enum.GetName(typeof(dmsMenuItemMenuItemType), dmsMenuItemMenuItemType.DmsMenuEditProperties));
                        myMenuItem.group = "100";
                        myMenuItem.order = "5";
                        switch (MenuType)
                        {
                            case jallavikDmsMenuMenuType.Workarea:
                                myMenuItem.href = myContentApi.ApplicationPath + "edit.aspx?menuItemType=EditProperties&menuType=" + MenuType.ToString() + "&close=false&LangType=" + ContentLanguage + "&id=" + ContentId +
                                                  "&type=update&back_file=content.aspx&back_action=View&back_folder_id=" + FolderId +
                                                  "&back_id=" + ContentId + GetBackQSParams("edit.aspx", FolderId) + "&back_LangType=" + ContentLanguage + "&officeInstalled=" + CreateIESpecificMenu +
                                                  "&pullapproval=" + pullApprovalValue + (TaxonomyOverrideId == 0 ? "" : "&TaxonomyId=" + TaxonomyOverrideId);
                                break;
                            case jallavikDmsMenuMenuType.CommunityGroup:
                            case jallavikDmsMenuMenuType.CommunityUser:
                            case jallavikDmsMenuMenuType.Favorites:
                                myMenuItem.href = myContentApi.ApplicationPath + "community/ManageCommunityDocuments.aspx?LangType=" + ContentLanguage + "&id=" + ContentId + "&type=update&prop=doc&dynamicbox=true&EkTB_iframe=true&height=480&width=640&modal=true";
                                myMenuItem.onclick = "ShowDynamicContentBox(this);Jallavik.DMSMenu.DestroyMenu();return false;";
                                break;
                            case jallavikDmsMenuMenuType.Taxonomy:
                                if (myContentApi.RequestInformationRef.IsMembershipUser != 1)
                                {
                                    myMenuItem.href = myContentApi.ApplicationPath + "edit.aspx?menuItemType=EditProperties&menuType=" + MenuType.ToString() + "&close=true&LangType=" + ContentLanguage + "&id=" + ContentId +
                                                     "&type=update&back_file=content.aspx&back_action=View&back_folder_id=" + FolderId +
                                                     "&back_id=" + ContentId + GetBackQSParams("edit.aspx", FolderId) + "&back_LangType=" + ContentLanguage + "&officeInstalled=" + CreateIESpecificMenu +
                                                     "&pullapproval=" + pullApprovalValue + (TaxonomyOverrideId == 0 ? "" : "&TaxonomyId=" + TaxonomyOverrideId);
                                    myMenuItem.onclick = "window.open(this.href, 'Admin400', 'location=0,status=1,scrollbars=1,resizable=1, width:900, height:580');return false;";
                                }
                                else
                                {
                                    myMenuItem.href = myContentApi.ApplicationPath + "community/ManageCommunityDocuments.aspx?LangType=" + ContentLanguage + "&id=" + ContentId + "&type=update&prop=doc";
                                    myMenuItem.onclick = "window.open(this.href, 'Admin400', 'location=0,status=1,scrollbars=1,resizable=1, width:900, height:580');return false;";
                                }
                                break;
                            default:
                                break;
                        }
                        // An item whose menu type set no href is dropped. For type 101, the
                        // default menu-type case leaves href null.
                        if (myMenuItem.href != null)
                        {
                            myMenuItems.Add(myMenuItem);
                        }
                    }
                    else
                    {
                        // Type 101 without the office-specific menu. Edit is offered in the
                        // workarea, and in taxonomy for non-membership users. Edit Properties is
                        // offered only in community menus.
                        myMenuItem = new dmsMenuItem();
                        myMenuItem.menuItemType = dmsMenuItemMenuItemType.DmsMenuEdit;
                        myMenuItem.label = MessageHelper.GetMessage(Enum.GetName(typeof(dmsMenuItemMenuItemType), dmsMenuItemMenuItemType.DmsMenuEdit));
                        myMenuItem.group = "100";
                        myMenuItem.order = "2";
                        switch (MenuType)
                        {
                            case jallavikDmsMenuMenuType.Workarea:
                                myMenuItem.href = myContentApi.ApplicationPath + "edit.aspx?menuItemType=Edit&menuType=" + MenuType.ToString() + "&close=false&LangType=" + ContentLanguage + "&id=" + ContentId +
                                                  "&type=update&back_file=content.aspx&back_action=View&back_folder_id=" + FolderId +
                                                  "&back_id=" + ContentId + GetBackQSParams("edit.aspx", FolderId) + "&back_LangType=" + ContentLanguage + "&officeInstalled=" + CreateIESpecificMenu +
                                                  "&pullapproval=" + pullApprovalValue + (TaxonomyOverrideId == 0 ? "" : "&TaxonomyId=" + TaxonomyOverrideId);
                                break;
                            case jallavikDmsMenuMenuType.CommunityGroup:
                            case jallavikDmsMenuMenuType.CommunityUser:
                            case jallavikDmsMenuMenuType.Favorites:
                                // Community menus get no Edit item here; the null href makes the
                                // check below drop it.
                                myMenuItem.href = null;
                                break;
                            case jallavikDmsMenuMenuType.Taxonomy:
                                if (myContentApi.RequestInformationRef.IsMembershipUser != 1)
                                {
                                    myMenuItem.href = myContentApi.ApplicationPath + "edit.aspx?menuItemType=Edit&menuType=" + MenuType.ToString() + "&close=true&LangType=" + ContentLanguage + "&id=" + ContentId +
                                                     "&type=update&back_file=content.aspx&back_action=View&back_folder_id=" + FolderId +
                                                     "&back_id=" + ContentId + GetBackQSParams("edit.aspx", FolderId) + "&back_LangType=" + ContentLanguage + "&officeInstalled=" + CreateIESpecificMenu +
                                                     "&pullapproval=" + pullApprovalValue + (TaxonomyOverrideId == 0 ? "" : "&TaxonomyId=" + TaxonomyOverrideId);
                                    myMenuItem.onclick = "window.open(this.href, 'Admin400', 'location=0,status=1,scrollbars=1,resizable=1, width:900, height:580');return false;";
                                }
                                break;
                            default:
                                break;
                        }
                        if (myMenuItem.href != null)
                        {
                            myMenuItems.Add(myMenuItem);
                        }
                        myMenuItem = new dmsMenuItem();
                        myMenuItem.menuItemType = dmsMenuItemMenuItemType.DmsMenuEditProperties;
                        myMenuItem.label = MessageHelper.GetMessage(Enum.GetName(typeof(dmsMenuItemMenuItemType), dmsMenuItemMenuItemType.DmsMenuEditProperties));
                        myMenuItem.group = "100";
                        myMenuItem.order = "5";
                        switch (MenuType)
                        {
                            case jallavikDmsMenuMenuType.Workarea:
                                // Workarea and taxonomy menus get no properties item on this path.
                                myMenuItem.href = null;
                                break;
                            case jallavikDmsMenuMenuType.CommunityGroup:
                            case jallavikDmsMenuMenuType.CommunityUser:
                            case jallavikDmsMenuMenuType.Favorites:
                                myMenuItem.href = myContentApi.ApplicationPath + "community/ManageCommunityDocuments.aspx?LangType=" + ContentLanguage + "&id=" + ContentId + "&type=update&prop=doc&dynamicbox=true&EkTB_iframe=true&height=480&width=640&modal=true";
                                myMenuItem.onclick = "ShowDynamicContentBox(this);Jallavik.DMSMenu.DestroyMenu();return false;";
                                break;
                            case jallavikDmsMenuMenuType.Taxonomy:
                                myMenuItem.href = null;
                                break;
                        }
                        if (myMenuItem.href != null)
                        {
                            myMenuItems.Add(myMenuItem);
                        }
                    }
                    break;
                case "3333":
                    // Type 3333 offers Edit only while the loaded content's status is not "S".
                    // Outside the workarea, "incontext=true&" is inserted straight after the "?"
                    // and the link opens in a pop-up.
                    if (m_ContentData.Status != "S")
                    {
                        myMenuItem = new dmsMenuItem();
                        myMenuItem.menuItemType = dmsMenuItemMenuItemType.DmsMenuEdit;
                        myMenuItem.label = MessageHelper.GetMessage(Enum.GetName(typeof(dmsMenuItemMenuItemType), dmsMenuItemMenuItemType.DmsMenuEdit));
                        myMenuItem.group = "100";
                        myMenuItem.order = "2";
                        myMenuItem.href = myContentApi.ApplicationPath + "commerce/catalogentry.aspx?" + (MenuType == jallavikDmsMenuMenuType.Workarea ? "" : "incontext=true&") + "menuItemType=Edit&menuType=" + MenuType.ToString() + "&close=false&LangType=" + ContentLanguage + "&id=" + ContentId +
                                          "&type=update&back_file=content.aspx&back_action=View&back_folder_id=" + FolderId +
                                          "&back_id=" + ContentId + "&back_callerpage=content.aspx&back_origurl=action%3dViewContentByCategory%26id%3d" + FolderId +
                                          "&back_LangType=" + ContentLanguage + "&officeInstalled=" + CreateIESpecificMenu +
                                          "&pullapproval=" + pullApprovalValue + (TaxonomyOverrideId == 0 ? "" : "&TaxonomyId=" + TaxonomyOverrideId);
                        if (MenuType != jallavikDmsMenuMenuType.Workarea)
                            myMenuItem.onclick = "window.open(this.href, 'Admin400', 'location=0,status=1,scrollbars=1,resizable=1, width:900, height:580');return false;";
                        myMenuItems.Add(myMenuItem);
                    }
                    break;
                default:
                    // Other types. Non-membership users get Edit according to the menu type, and
                    // everyone gets Edit Properties where the menu type provides one. In community
                    // menus the properties box uses prop=image for image assets and prop=doc
                    // otherwise.
                    if (myContentApi.RequestInformationRef.IsMembershipUser != 1)
                    {
                        myMenuItem = new dmsMenuItem();
                        myMenuItem.menuItemType = dmsMenuItemMenuItemType.DmsMenuEdit;
                        myMenuItem.label = MessageHelper.GetMessage(Enum.GetName(typeof(dmsMenuItemMenuItemType), dmsMenuItemMenuItemType.DmsMenuEdit));
                        myMenuItem.group = "100";
                        myMenuItem.order = "2";
                        switch (MenuType)
                        {
                            case jallavikDmsMenuMenuType.Workarea:
                                myMenuItem.href = myContentApi.ApplicationPath + "edit.aspx?menuItemType=Edit&menuType=" + MenuType.ToString() + "&close=false&LangType=" + ContentLanguage + "&id=" + ContentId +
                                                 "&type=update&back_file=content.aspx&back_action=View&back_folder_id=" + FolderId +
                                                 "&back_id=" + ContentId + GetBackQSParams("edit.aspx", FolderId) + "&back_LangType=" + ContentLanguage +
                                                 "&pullapproval=" + pullApprovalValue + (TaxonomyOverrideId == 0 ? "" : "&TaxonomyId=" + TaxonomyOverrideId);
                                break;
                            case jallavikDmsMenuMenuType.CommunityGroup:
                            case jallavikDmsMenuMenuType.CommunityUser:
                            case jallavikDmsMenuMenuType.Favorites:
                                myMenuItem.href = myContentApi.ApplicationPath + "edit.aspx?menuItemType=Edit&menuType=" + MenuType.ToString() + "&close=true&LangType=" + ContentLanguage + "&id=" + ContentId +
                                                 "&type=update&back_file=content.aspx&back_action=View&back_folder_id=" + FolderId +
                                                 "&back_id=" + ContentId + "&back_callerpage=content.aspx&back_origurl=action%3dViewContentByCategory%26id%3d" + FolderId +
                                                 "&back_LangType=" + ContentLanguage +
                                                 "&pullapproval=" + pullApprovalValue + (TaxonomyOverrideId == 0 ? "" : "&TaxonomyId=" + TaxonomyOverrideId);
                                // Community edit opens in an unnamed window with close=true and a
                                // fixed back link to the folder listing.
                                myMenuItem.onclick = "window.open(this.href, '', 'location=0,status=1,scrollbars=1,resizable=1, width:900, height:580');return false;";
                                break;
                            case jallavikDmsMenuMenuType.Taxonomy:
                                if (myContentApi.RequestInformationRef.IsMembershipUser != 1)
                                {
                                    myMenuItem.href = myContentApi.ApplicationPath + "edit.aspx?menuItemType=Edit&menuType=" + MenuType.ToString() + "&close=true&LangType=" + ContentLanguage + "&id=" + ContentId +
                                                     "&type=update&back_file=content.aspx&back_action=View&back_folder_id=" + FolderId +
                                                     "&back_id=" + ContentId + GetBackQSParams("edit.aspx", FolderId) + "&back_LangType=" + ContentLanguage +
                                                     "&pullapproval=" + pullApprovalValue + (TaxonomyOverrideId == 0 ? "" : "&TaxonomyId=" + TaxonomyOverrideId);
                                    myMenuItem.onclick = "window.open(this.href, 'Admin400', 'location=0,status=1,scrollbars=1,resizable=1, width:900, height:580');return false;";
                                }
                                break;
                            default:
                                break;
                        }
                        myMenuItems.Add(myMenuItem);
                    }
                    myMenuItem = new dmsMenuItem();
                    myMenuItem.menuItemType = dmsMenuItemMenuItemType.DmsMenuEditProperties;
                    myMenuItem.label = MessageHelper.GetMessage(Enum.GetName(typeof(dmsMenuItemMenuItemType), dmsMenuItemMenuItemType.DmsMenuEditProperties));
                    myMenuItem.group = "100";
                    myMenuItem.order = "5";
                    switch (MenuType)
                    {
                        case jallavikDmsMenuMenuType.Workarea:
                            myMenuItem.href = myContentApi.ApplicationPath + "edit.aspx?menuItemType=EditProperties&menuType=" + MenuType.ToString() + "&close=false&LangType=" + ContentLanguage + "&id=" + ContentId +
                                              "&type=update&back_file=content.aspx&back_action=View&back_folder_id=" + FolderId +
                                              "&back_id=" + ContentId + GetBackQSParams("edit.aspx", FolderId) + "&back_LangType=" + ContentLanguage + "&officeInstalled=" + CreateIESpecificMenu +
                                              "&pullapproval=" + pullApprovalValue + (TaxonomyOverrideId == 0 ? "" : "&TaxonomyId=" + TaxonomyOverrideId);
                            break;
                        case jallavikDmsMenuMenuType.CommunityGroup:
                        case jallavikDmsMenuMenuType.CommunityUser:
                        case jallavikDmsMenuMenuType.Favorites:
                            // Path.GetExtension returns the extension with its dot, or an empty
                            // string when there is none. The image test decides between the image
                            // and document properties forms.
                            if (EkFunctions.IsImage(Path.GetExtension(m_ContentData.AssetData.Version)))
                            {
                                myMenuItem.href = myContentApi.ApplicationPath + "community/ManageCommunityDocuments.aspx?LangType=" + ContentLanguage + "&id=" + ContentId + "&type=update&prop=image&dynamicbox=true&EkTB_iframe=true&height=480&width=640&modal=true";
                                myMenuItem.onclick = "ShowDynamicContentBox(this);Jallavik.DMSMenu.DestroyMenu();return false;";
                            }
                            else
                            {
                                myMenuItem.href = myContentApi.ApplicationPath + "community/ManageCommunityDocuments.aspx?LangType=" + ContentLanguage + "&id=" + ContentId + "&type=update&prop=doc&dynamicbox=true&EkTB_iframe=true&height=480&width=640&modal=true";
                                myMenuItem.onclick = "ShowDynamicContentBox(this);Jallavik.DMSMenu.DestroyMenu();return false;";
                            }
                            break;
                        case jallavikDmsMenuMenuType.Taxonomy:
                            if (myContentApi.RequestInformationRef.IsMembershipUser != 1)
                            {
                                myMenuItem.href = myContentApi.ApplicationPath + "edit.aspx?menuItemType=EditProperties&menuType=" + MenuType.ToString() + "&close=true&LangType=" + ContentLanguage + "&id=" + ContentId +
                                                 "&type=update&back_file=content.aspx&back_action=View&back_folder_id=" + FolderId +
                                                 "&back_id=" + ContentId + GetBackQSParams("edit.aspx", FolderId) + "&back_LangType=" + ContentLanguage + "&officeInstalled=" + CreateIESpecificMenu +
                                                 "&pullapproval=" + pullApprovalValue + (TaxonomyOverrideId == 0 ? "" : "&TaxonomyId=" + TaxonomyOverrideId);
                                myMenuItem.onclick = "window.open(this.href, 'Admin400', 'location=0,status=1,scrollbars=1,resizable=1, width:900, height:580');return false;";
                            }
                            else
                            {
                                myMenuItem.href = myContentApi.ApplicationPath + "community/ManageCommunityDocuments.aspx?LangType=" + ContentLanguage + "&id=" + ContentId + "&type=update&prop=doc";
                                myMenuItem.onclick = "window.open(this.href, 'Admin400', 'location=0,status=1,scrollbars=1,resizable=1, width:900, height:580');return false;";
                            }
                            break;
                        default:
                            break;
                    }
                    if (myMenuItem.href != null)
                    {
                        myMenuItems.Add(myMenuItem);
                    }
                    break;
            }
            // Check Out and Save As (sort key 301) is offered only for asset types, only outside
            // community menus, and only while the content is not checked out. The type string must
            // be numeric for Convert.ToInt64.
            bool assetContentType = EkConstants.IsAssetContentType(Convert.ToInt64(contentType), true);
            if (assetContentType && !IsDmsCommunityMenu() && contentStatus != dmsContentItemStatus.checkedOut)
            {
                myMenuItem = new dmsMenuItem();
                myMenuItem.menuItemType = dmsMenuItemMenuItemType.DmsMenuCheckOutAndSaveAs;
                myMenuItem.label = MessageHelper.GetMessage(Enum.GetName(typeof(dmsMenuItemMenuItemType), dmsMenuItemMenuItemType.DmsMenuCheckOutAndSaveAs));
                myMenuItem.group = "300";
                myMenuItem.order = "1";
                // This link differs from the Save As link built in GetMenuItemsView by
                // checkout=true and the added pullapproval value. The script opens it and then
                // refreshes the page.
                myMenuItem.href = myContentApi.ApplicationPath + "DmsMenu/menuActions/LocalCopyAsset.aspx?id=" + ContentId + "&content_language=" + ContentLanguage + "&checkout=true&officeInstalled=" + CreateIESpecificMenu + "&pullapproval=" + pullApprovalValue;
                myMenuItem.onclick = "window.open(this.href);Jallavik.DMSMenu.RefreshPage();Jallavik.DMSMenu.DestroyMenu();return false;";
                myMenuItems.Add(myMenuItem);
            }
            return myMenuItems;
        }
        /// <summary>
        /// Builds a single Sync item with sort key 181. Its script passes language, content id,
        /// asset id and version, folder id, the domain-folder flag and the sync page path to the
        /// client sync routine. The "1" to "4" branch also closes the menu after starting sync,
        /// while the default branch leaves it open. isDomainFolder must already have been set by
        /// GetContent.
        /// </summary>
        private List<dmsMenuItem> GetMenuItemsSync(string contentType)
        {
            List<dmsMenuItem> myMenuItems = new List<dmsMenuItem>();
            dmsMenuItem myMenuItem;
            ContentAPI myContentApi = new ContentAPI();

            myMenuItem = new dmsMenuItem();
            myMenuItem.menuItemType = dmsMenuItemMenuItemType.DmsMenuSync;
            myMenuItem.label = MessageHelper.GetMessage(Enum.GetName(typeof(dmsMenuItemMenuItemType), dmsMenuItemMenuItemType.DmsMenuSync));
            myMenuItem.group = "180";
            myMenuItem.order = "1";

            // The sync page path is built from SitePath.
            string dmsSyncPath = myContentApi.SitePath.ToString() + "workarea/sync/DmsSync.aspx";
            
            switch (contentType)
            {
                case "1":
                case "2":
                case "3":
                case "4":
                    switch (MenuType)
                    {
                        case jallavikDmsMenuMenuType.Workarea:
                            myMenuItem.href = "#Sync";
                            // The asset version is escaped for its quoted literal. The ids and
                            // language are numbers, and isDomainFolder is inserted bare as true or
                            // false.
                            myMenuItem.onclick = "Jallavik.DMSMenu.Sync({contentLanguage: '" + ContentLanguage + "',contentId: '" + ContentId + "', contentAssetId: '" + m_ContentData.AssetData.Id + "', contentAssetVersion: '" + HttpUtility.JavaScriptStringEncode(m_ContentData.AssetData.Version) + "', folderId: " + FolderId + ", isMultisite: " + isDomainFolder + ", dmsSyncPath: '" + dmsSyncPath + "'});Jallavik.DMSMenu.DestroyMenu();return false";
                            break;
                        case jallavikDmsMenuMenuType.CommunityGroup:
                            myMenuItem.href = "#Sync";
                            myMenuItem.onclick = "Jallavik.DMSMenu.Sync({contentLanguage: '" + ContentLanguage + "',contentId: '" + ContentId + "', contentAssetId: '" + m_ContentData.AssetData.Id + "', contentAssetVersion: '" + HttpUtility.JavaScriptStringEncode(m_ContentData.AssetData.Version) + "', folderId: " + FolderId + ", isMultisite: " + isDomainFolder + ", dmsSyncPath: '" + dmsSyncPath + "'});Jallavik.DMSMenu.DestroyMenu();return false";
                            break;
                        case jallavikDmsMenuMenuType.CommunityUser:
                            myMenuItem.href = "#Sync";
                            myMenuItem.onclick = "Jallavik.DMSMenu.Sync({contentLanguage: '" + ContentLanguage + "',contentId: '" + ContentId + "', contentAssetId: '" + m_ContentData.AssetData.Id + "', contentAssetVersion: '" + HttpUtility.JavaScriptStringEncode(m_ContentData.AssetData.Version) + "', folderId: " + FolderId + ", isMultisite: " + isDomainFolder + ", dmsSyncPath: '" + dmsSyncPath + "'});Jallavik.DMSMenu.DestroyMenu();return false";
                            break;
                        case jallavikDmsMenuMenuType.Taxonomy:
                            myMenuItem.href = "#Sync";
                            myMenuItem.onclick = "Jallavik.DMSMenu.Sync({contentLanguage: '" + ContentLanguage + "',contentId: '" + ContentId + "', contentAssetId: '" + m_ContentData.AssetData.Id + "', contentAssetVersion: '" + HttpUtility.JavaScriptStringEncode(m_ContentData.AssetData.Version) + "', folderId: " + FolderId + ", isMultisite: " + isDomainFolder + ", dmsSyncPath: '" + dmsSyncPath + "'});Jallavik.DMSMenu.DestroyMenu();return false";
                            break;
                    }
                    myMenuItems.Add(myMenuItem);
                    break;
                default:
                    switch (MenuType)
                    {
                        case jallavikDmsMenuMenuType.Workarea:
                            myMenuItem.href = "#Sync";
                            myMenuItem.onclick = "Jallavik.DMSMenu.Sync({contentLanguage: '" + ContentLanguage + "',contentId: '" + ContentId + "', contentAssetId: '" + m_ContentData.AssetData.Id + "', contentAssetVersion: '" + HttpUtility.JavaScriptStringEncode(m_ContentData.AssetData.Version) + "', folderId: " + FolderId + ", isMultisite: " + isDomainFolder + ", dmsSyncPath: '" + dmsSyncPath + "'});return false;";
                            break;
                        case jallavikDmsMenuMenuType.CommunityGroup:
                            myMenuItem.href = "#Sync";
                            myMenuItem.onclick = "Jallavik.DMSMenu.Sync({contentLanguage: '" + ContentLanguage + "',contentId: '" + ContentId + "', contentAssetId: '" + m_ContentData.AssetData.Id + "', contentAssetVersion: '" + HttpUtility.JavaScriptStringEncode(m_ContentData.AssetData.Version) + "', folderId: " + FolderId + ", isMultisite: " + isDomainFolder + ", dmsSyncPath: '" + dmsSyncPath + "'});return false;";
                            break;
                        case jallavikDmsMenuMenuType.CommunityUser:
                            myMenuItem.href = "#Sync";
                            myMenuItem.onclick = "Jallavik.DMSMenu.Sync({contentLanguage: '" + ContentLanguage + "',contentId: '" + ContentId + "', contentAssetId: '" + m_ContentData.AssetData.Id + "', contentAssetVersion: '" + HttpUtility.JavaScriptStringEncode(m_ContentData.AssetData.Version) + "', folderId: " + FolderId + ", isMultisite: " + isDomainFolder + ", dmsSyncPath: '" + dmsSyncPath + "'});return false;";
                            break;
                        case jallavikDmsMenuMenuType.Taxonomy:
                            myMenuItem.href = "#Sync";
                            myMenuItem.onclick = "Jallavik.DMSMenu.Sync({contentLanguage: '" + ContentLanguage + "',contentId: '" + ContentId + "', contentAssetId: '" + m_ContentData.AssetData.Id + "', contentAssetVersion: '" + HttpUtility.JavaScriptStringEncode(m_ContentData.AssetData.Version) + "', folderId: " + FolderId + ", isMultisite: " + isDomainFolder + ", dmsSyncPath: '" + dmsSyncPath + "'});return false;";
                            break;
                    }
                    myMenuItems.Add(myMenuItem);
                    break;
            }
            return myMenuItems;
        }

        /// <summary>
        /// Returns the query-string tail that tells the target page where to return. By default it
        /// points back to the folder listing with the page number: callerpage and origurl for
        /// content.aspx and cmsform.aspx, and back_-prefixed names for edit.aspx. For folder 12,
        /// page 3 and edit.aspx it yields
        /// &amp;back_callerpage=content.aspx&amp;back_origurl=action%3dViewContentByCategory%26id%3d12%26currentpage%3d3.
        /// Any other page name yields an empty string.
        /// </summary>
        private string GetBackQSParams(string page, long folderid)
        {
            string backQs = "";
            switch (page)
            {
                case "content.aspx":
                case "cmsform.aspx":
                    backQs = "&callerpage=content.aspx&origurl=action%3dViewContentByCategory%26id%3d" + folderid + "%26currentpage%3d" + currentPage;
                    break;
                case "edit.aspx":
                    backQs = "&back_callerpage=content.aspx&back_origurl=action%3dViewContentByCategory%26id%3d" + folderid + "%26currentpage%3d" + currentPage;
                    break;
            }
            // Rewrites the back link from the caller's URL. For BackUrl
            // "/site/WorkArea/content.aspx?action=View&id=5&currentpage=3" with ApplicationPath
            // "/site/WorkArea/", backPage becomes "content.aspx" and backPageQs becomes
            // "action=View&id=5&currentpage=N", where N is this request's currentPage. BackUrl
            // must contain ".aspx", because the search for "?" starts from that index.
            if (BackUrl != null)
            {
                int iIndex;
                iIndex = BackUrl.IndexOf(".aspx");
                int startIndex;
                int endIndex;
                // When ApplicationPath is not found in BackUrl, the page name starts after the
                // last slash before ".aspx", so "/x/list.aspx?a=1" gives "list.aspx".
                startIndex = BackUrl.IndexOf(m_ContentApi.ApplicationPath);
                if (startIndex > (-1))
                {
                    startIndex += m_ContentApi.ApplicationPath.Length;
                }
                else
                {
                    startIndex = BackUrl.LastIndexOf("/", iIndex) + 1;
                }
                endIndex = BackUrl.IndexOf("?", iIndex);
                // A BackUrl with no "?" after ".aspx" keeps the default back parameters built
                // above.
                if (startIndex > (-1) && endIndex > (-1))
                {
                    string backPage;
                    string backPageQs;
                    int currentPageIndex;
                    // backPage is the text from the start index up to the "?", and backPageQs is
                    // everything after the "?".
                    backPage = BackUrl.Substring(startIndex, endIndex - startIndex);
                    backPageQs = BackUrl.Substring(endIndex + 1);

                    // Anything from "&currentpage=" onward is cut off before the current page is
                    // appended again, so the parameter appears only once. A currentpage at index 0
                    // has no leading "&" and is not matched.
                    currentPageIndex = backPageQs.IndexOf("&currentpage=");
                    backPageQs =  currentPageIndex > 0 ? backPageQs.Remove(currentPageIndex) : backPageQs;
                    backPageQs = backPageQs + "&currentpage=" + currentPage;

                    switch (page)
                    {
                        case "content.aspx":
                        case "cmsform.aspx":
                            // The rewritten query is URL-encoded so that it stays inside the
                            // single origurl parameter.
                            backQs = "&callerpage=" + backPage + "&origurl=" + EkFunctions.UrlEncode(backPageQs);
                            break;
                        case "edit.aspx":
                            backQs = "&back_callerpage=" + backPage + "&back_origurl=" + EkFunctions.UrlEncode(backPageQs);
                            break;
                    }
                }
            }
            return backQs;
        }

        /// <summary>
        /// Builds the view items. There is one View item chosen by type string and menu type, then
        /// View Properties (104) for non-membership users and View History (103) for some types.
        /// Type 3333 in the workarea adds analytics, and asset types add Save As (302).
        /// </summary>
        private List<dmsMenuItem> GetMenuItemsView(string contentType)
        {
            List<dmsMenuItem> myMenuItems = new List<dmsMenuItem>();
            // Approved content links to the published view. Content in every other status links to
            // the staged view.
            String pageType = m_ContentData.Status == "A" ? "View" : "ViewStaged";
            dmsMenuItem myMenuItem;
            ContentAPI myContentApi = new ContentAPI();
            string officeFileURI = string.Empty;
            AssetManagement.AssetManagementService AssetService;
            Jallavik.ASM.AssetConfig.AssetData myAsset = null;
            // For types 101 and 102 the asset record is loaded up front. The office path built
            // from it is used only by the "101" case below.
            if (ContentType == 101 || ContentType == 102)
            {
                AssetService = new AssetManagement.AssetManagementService();
                myAsset = AssetService.GetAssetData(m_ContentData.AssetData.Id);
                officeFileURI = GetFolderPath(m_ContentData.FolderId) + EkFunctions.UrlEncode(myAsset.Handle);
            }
            switch (contentType)
            {
                case "1":
                case "2":
                case "3":
                case "4":
                case "3333":
                    myMenuItem = new dmsMenuItem();
                    myMenuItem.menuItemType = dmsMenuItemMenuItemType.DmsMenuView;
                    myMenuItem.label = MessageHelper.GetMessage(Enum.GetName(typeof(dmsMenuItemMenuItemType), dmsMenuItemMenuItemType.DmsMenuView));
                    myMenuItem.group = "100";
                    myMenuItem.order = "1";
                    switch (MenuType)
                    {
                        case jallavikDmsMenuMenuType.Workarea:
                            // Types 2 and 4 open the form viewer. Type 1 page-builder pages open
                            // the page itself in a new window, with the same staging-domain rule
                            // as Edit Layout. All other types open the content view.
                            if (ContentType == 2 || ContentType == 4)
                            {
                                myMenuItem.href = myContentApi.ApplicationPath + "cmsform.aspx?action=ViewForm&folder_id=" + FolderId + "&form_id=" + ContentId + "&LangType=" + ContentLanguage + GetBackQSParams("cmsform.aspx", FolderId) + "&officeInstalled=" + CreateIESpecificMenu;
                            }
                            else if (ContentType == 1)
                            {
                                if (ContentSubType == EkEnumeration.CMSContentSubtype.PageBuilderData ||
                               ContentSubType == EkEnumeration.CMSContentSubtype.PageBuilderMasterData)
                                {
                                    string siteUrl=string.Empty;
                                    m_refContent = m_ContentApi.EkContentRef;
                                    if (m_ContentApi.RequestInformationRef.IsStaging
                            && EkFunctions.GetConfigBoolean("ek_allowMultipleDomain", false)
                            && !string.IsNullOrEmpty(FolderData.DomainStaging)
                            && FolderData.DomainStaging != FolderData.DomainProduction)
                                    {
                                        siteUrl = HttpContext.Current.Request.Url.Scheme + "://" + FolderData.DomainStaging;
                                        myMenuItem.href = siteUrl + myContentApi.SitePath + m_ContentData.Quicklink;
                                    }
                                    else
                                    {
                                        myMenuItem.href = myContentApi.SitePath + m_ContentData.Quicklink;
                                    }
                                    
                                    myMenuItem.onclick = "window.open(this.href, '_blank', 'location=0,status=1,scrollbars=1,resizable=1, width:900, height:580');Jallavik.DMSMenu.DestroyMenu();return false;";
                                }
                                else
                                {
                                    myMenuItem.href = myContentApi.ApplicationPath + "content.aspx?action=" + pageType + "&folder_id=" + FolderId + "&id=" + ContentId + "&LangType=" + ContentLanguage + GetBackQSParams("content.aspx", FolderId) + "&officeInstalled=" + CreateIESpecificMenu;
                                }
                            }
                            else
                            {
                                myMenuItem.href = myContentApi.ApplicationPath + "content.aspx?action=" + pageType + "&folder_id=" + FolderId + "&id=" + ContentId + "&LangType=" + ContentLanguage + GetBackQSParams("content.aspx", FolderId) + "&officeInstalled=" + CreateIESpecificMenu;
                            }
                            break;
                        case jallavikDmsMenuMenuType.CommunityGroup:
                        case jallavikDmsMenuMenuType.CommunityUser:
                        case jallavikDmsMenuMenuType.Favorites:
                            // Community menus. Non-media assets open in workspace.aspx unless the
                            // quicklink already goes through downloadasset.aspx, in which case the
                            // quicklink is used under the application path. Non-asset content uses
                            // the site quicklink with LangType appended. A ContentLanguage of 0 or
                            // less falls back to the API's default content language.
                            if (EkConstants.IsAssetContentType(m_ContentData.ContType, true) && m_ContentData.ContType != EkConstants.CMSContentType_Media && m_ContentData.Type != EkConstants.CMSContentType_Media)
                            {
                                // The quicklink is lowercased before the search, so
                                // downloadasset.aspx is matched in any casing.
                                if (m_ContentData.Quicklink.ToLower().IndexOf("downloadasset.aspx") == -1)
                                {
                                    if (ContentLanguage > 0)
                                    {
                                        myMenuItem.href = myContentApi.ApplicationPath + "workspace.aspx?id=" + ContentId + "&LangType=" + ContentLanguage;
                                    }
                                    else
                                    {
                                        myMenuItem.href = myContentApi.ApplicationPath + "workspace.aspx?id=" + ContentId + "&LangType=" + myContentApi.DefaultContentLanguage;
                                    }
                                }
                                else
                                {
                                    myMenuItem.href = myContentApi.ApplicationPath + m_ContentData.Quicklink;
                                }
                            }
                            else
                            {
                                if (ContentLanguage > 0)
                                {
                                    myMenuItem.href = myContentApi.SitePath + m_ContentData.Quicklink + "&LangType=" + ContentLanguage;
                                }
                                else
                                {
                                    myMenuItem.href = myContentApi.SitePath + m_ContentData.Quicklink + "&LangType=" + myContentApi.DefaultContentLanguage;
                                }
                            }
                            break;
                        case jallavikDmsMenuMenuType.Taxonomy:
                            myMenuItem.href = myContentApi.SitePath + m_ContentData.Quicklink;
                            break;
                        default:
                            break;
                    }
                    myMenuItems.Add(myMenuItem);
                    break;
                case "7":
                    myMenuItem = new dmsMenuItem();
                    myMenuItem.menuItemType = dmsMenuItemMenuItemType.DmsMenuView;
                    myMenuItem.label = MessageHelper.GetMessage(Enum.GetName(typeof(dmsMenuItemMenuItemType), dmsMenuItemMenuItemType.DmsMenuView));
                    myMenuItem.group = "100";
                    myMenuItem.order = "1";
                    switch (MenuType)
                    {
                        case jallavikDmsMenuMenuType.Workarea:
                            // Type 7 opens the library item page in the workarea. Every other menu
                            // uses the raw quicklink, without any path prefix.
                            myMenuItem.href = myContentApi.ApplicationPath + "library.aspx?action=ViewLibraryItem&parent_id=" + FolderId + "&id=" + ContentId+"&LangType="+ContentLanguage;
                            break;
                        default:
                            myMenuItem.href = m_ContentData.Quicklink;
                            break;
                    }
                    myMenuItems.Add(myMenuItem);
                    break;
                case "101":
                    // Type 101 gets a view item only when the office-specific menu is on.
                    // Otherwise it has no View entry at all.
                    if (CreateIESpecificMenu)
                    {
                        myMenuItem = new dmsMenuItem();
                        myMenuItem.menuItemType = dmsMenuItemMenuItemType.DmsMenuViewInMicrosoftOffice;
                        myMenuItem.label = MessageHelper.GetMessage(Enum.GetName(typeof(dmsMenuItemMenuItemType), dmsMenuItemMenuItemType.DmsMenuViewInMicrosoftOffice));
                        myMenuItem.group = "100";
                        myMenuItem.order = "1";
                        myMenuItem.href = EkFunctions.GetOfficeLink(officeFileURI, true);
                        myMenuItems.Add(myMenuItem);
                    }
                    break;
                default:
                    myMenuItem = new dmsMenuItem();
                    myMenuItem.menuItemType = dmsMenuItemMenuItemType.DmsMenuView;
                    myMenuItem.label = MessageHelper.GetMessage(Enum.GetName(typeof(dmsMenuItemMenuItemType), dmsMenuItemMenuItemType.DmsMenuView));
                    myMenuItem.group = "100";
                    myMenuItem.order = "1";
                    switch (MenuType)
                    {
                        case jallavikDmsMenuMenuType.Workarea:
                            myMenuItem.href = myContentApi.ApplicationPath + "content.aspx?action=" + pageType + "&folder_id=" + FolderId + "&id=" + ContentId + "&LangType=" + ContentLanguage + GetBackQSParams("content.aspx", FolderId) + "&officeInstalled=" + CreateIESpecificMenu;
                            break;
                        case jallavikDmsMenuMenuType.CommunityGroup:
                        case jallavikDmsMenuMenuType.CommunityUser:
                        case jallavikDmsMenuMenuType.Favorites:
                            if (EkConstants.IsAssetContentType(m_ContentData.ContType, true) && m_ContentData.ContType != EkConstants.CMSContentType_Media && m_ContentData.Type != EkConstants.CMSContentType_Media)
                            {
                                if (m_ContentData.Quicklink.ToLower().IndexOf("downloadasset.aspx") == -1)
                                {
                                    if (ContentLanguage > 0)
                                    {
                                        myMenuItem.href = myContentApi.ApplicationPath + "workspace.aspx?id=" + ContentId + "&LangType=" + ContentLanguage + (TaxonomyOverrideId == 0 ? "" : "&taxoverride=" + TaxonomyOverrideId);
                                    }
                                    else
                                    {
                                        myMenuItem.href = myContentApi.ApplicationPath + "workspace.aspx?id=" + ContentId + "&LangType=" + myContentApi.DefaultContentLanguage + (TaxonomyOverrideId == 0 ? "" : "&taxoverride=" + TaxonomyOverrideId);
                                    }
                                }
                                else
                                {
                                    // A quicklink that already contains "WorkArea" is used as it
                                    // is. Otherwise the application path is put in front of it.
                                    myMenuItem.href = m_ContentData.Quicklink.IndexOf("WorkArea") > -1 ? m_ContentData.Quicklink : myContentApi.ApplicationPath + m_ContentData.Quicklink;
                                }
                            }
                            else
                            {
                                if (ContentLanguage > 0)
                                {
                                    myMenuItem.href = myContentApi.SitePath + m_ContentData.Quicklink + "&LangType=" + ContentLanguage + (TaxonomyOverrideId == 0 ? "" : "&taxoverride=" + TaxonomyOverrideId);
                                }
                                else
                                {
                                    myMenuItem.href = myContentApi.SitePath + m_ContentData.Quicklink + "&LangType=" + myContentApi.DefaultContentLanguage + (TaxonomyOverrideId == 0 ? "" : "&taxoverride=" + TaxonomyOverrideId);
                                }
                            }
                            break;
                        case jallavikDmsMenuMenuType.Taxonomy:
                            // In the default case contentType is none of the explicit case values.
                            // Type 104 takes the site quicklink, and other types take the asset
                            // view URL.
                            if (contentType == "104")
                            {
                                myMenuItem.href = myContentApi.SitePath + m_ContentData.Quicklink;
                            }
                            else
                            {
                                myMenuItem.href = myContentApi.GetViewUrl(m_ContentData.AssetData.Id, 0);
                            }
                            break;
                        default:
                            break;
                    }
                    myMenuItems.Add(myMenuItem);
                    break;
            }
            // Membership users never get View Properties.
            if (myContentApi.RequestInformationRef.IsMembershipUser != 1)
            {
                myMenuItem = new dmsMenuItem();
                myMenuItem.menuItemType = dmsMenuItemMenuItemType.DmsMenuViewProperties;
                myMenuItem.label = MessageHelper.GetMessage(Enum.GetName(typeof(dmsMenuItemMenuItemType), dmsMenuItemMenuItemType.DmsMenuViewProperties));
                myMenuItem.group = "100";
                myMenuItem.order = "4";
                switch (MenuType)
                {
                    case jallavikDmsMenuMenuType.Workarea:
                        myMenuItem.href = myContentApi.ApplicationPath + "content.aspx?menuItemType=ViewProperties&menuType=" + MenuType.ToString() + "&action=" + pageType + "&folder_id=" + FolderId + "&id=" + ContentId + "&LangType=" + ContentLanguage + GetBackQSParams("content.aspx", FolderId) + "&officeInstalled=" + CreateIESpecificMenu;
                        break;
                    case jallavikDmsMenuMenuType.CommunityGroup:
                    case jallavikDmsMenuMenuType.CommunityUser:
                    case jallavikDmsMenuMenuType.Taxonomy:
                    case jallavikDmsMenuMenuType.Favorites:
                        // Menus outside the workarea open View Properties through a redirect page
                        // in a pop-up. The redirect page gets the target page name and a fixed
                        // back link to the folder listing instead of GetBackQSParams.
                        myMenuItem.href = myContentApi.ApplicationPath + "DmsMenu/menuActions/WorkareaRedirect.aspx?menuItemType=ViewProperties&page=content.aspx&action=" + pageType + "&folder_id=" + FolderId + "&id=" + ContentId + "&LangType=" + ContentLanguage + "&callerpage=content.aspx&origurl=action%3dViewContentByCategory%26id%3d" + FolderId + "&officeInstalled=" + CreateIESpecificMenu;
                        myMenuItem.onclick = "window.open(this.href, 'Admin400', 'location=0,status=1,scrollbars=1,resizable=1, width:900, height:580');Jallavik.DMSMenu.DestroyMenu();return false;";
                        break;
                }
                if (myMenuItem.href != null)
                {
                    myMenuItems.Add(myMenuItem);
                }
            }
            // History is offered when the type given to the constructor is 104, 101, 102 or 106.
            // It opens a report for this content and language in a new window.
            if (ContentType == 104 || ContentType == 101 || ContentType == 102 || ContentType == 106)
            {
                myMenuItem = new dmsMenuItem();
                myMenuItem.menuItemType = dmsMenuItemMenuItemType.DmsMenuViewHistory;
                myMenuItem.label = MessageHelper.GetMessage(Enum.GetName(typeof(dmsMenuItemMenuItemType), dmsMenuItemMenuItemType.DmsMenuViewHistory));
                myMenuItem.group = "100";
                myMenuItem.order = "3";
                myMenuItem.href = myContentApi.ApplicationPath + "history.aspx?LangType=" + ContentLanguage + "&id=" + ContentId + "&action=report";
                myMenuItem.onclick = "window.open(this.href);Jallavik.DMSMenu.DestroyMenu();return false;";
                myMenuItems.Add(myMenuItem);
            }
            // This is an exact comparison, not a flag test. Only a permission value equal to Admin
            // or equal to Edit qualifies for the analytics item.
            if (UserPermissions == ContentAPI.userPermissions.Admin || UserPermissions == ContentAPI.userPermissions.Edit)
            {
                if (contentType == "3333" && MenuType == jallavikDmsMenuMenuType.Workarea)
                {
                    myMenuItems.Add(GetMenuItemEntryAnalytics());
                }
            }
            
            bool assetContentType = EkConstants.IsAssetContentType(Convert.ToInt64(contentType), true);
            if (assetContentType)
            {
                myMenuItem = new dmsMenuItem();
                myMenuItem.menuItemType = dmsMenuItemMenuItemType.DmsMenuSaveAs;
                myMenuItem.label = MessageHelper.GetMessage(Enum.GetName(typeof(dmsMenuItemMenuItemType), dmsMenuItemMenuItemType.DmsMenuSaveAs));
                myMenuItem.group = "300";
                myMenuItem.order = "2";
                myMenuItem.href = myContentApi.ApplicationPath + "DmsMenu/menuActions/LocalCopyAsset.aspx?id=" + ContentId + "&content_language=" + ContentLanguage + "&checkout=false&officeInstalled=" + CreateIESpecificMenu;
                // In community menus, Save As on an image asset requests the original image.
                if(IsDmsCommunityMenu() && EkFunctions.IsImage(Path.GetExtension(this.m_ContentData.AssetData.Version)))
                    myMenuItem.href += "&originalimage=true";
                myMenuItems.Add(myMenuItem);
            }
            return myMenuItems;
        }

        /// <summary>
        /// Asks the checkout holder to check the content in. The tooltip appends the holder's first
        /// and last name, which stay null and add nothing unless GetContent's admin branch recorded
        /// them. userIdFrom is the current API user, and userIdTo is the holder id recorded
        /// earlier. Sort key 202.
        /// </summary>
        private dmsMenuItem GetMenuItemRequestCheckIn()
        {
            dmsMenuItem myMenuItem = new dmsMenuItem();
            ContentAPI myContemtApi = new ContentAPI();
            myMenuItem.menuItemType = dmsMenuItemMenuItemType.DmsMenuRequestCheckIn;
            myMenuItem.label = MessageHelper.GetMessage(Enum.GetName(typeof(dmsMenuItemMenuItemType), dmsMenuItemMenuItemType.DmsMenuRequestCheckIn));
            myMenuItem.toolTip = MessageHelper.GetMessage("DmsMenuRequestCheckInToolTip") + " " + CheckedOutUserFirstName + " " + CheckedOutUserLastName;
            myMenuItem.group = "200";
            myMenuItem.order = "2";
            myMenuItem.href = myContemtApi.ApplicationPath + "DmsMenu/menuActions/MenuActions.aspx?action=requestcheckin&contentId=" + ContentId +
                                                "&LangType=" + ContentLanguage + "&userIdFrom=" + m_ContentApi.UserId + "&userIdTo=" + CheckedOutUserId + "&currentpage=" + currentPage;
            myMenuItem.onclick = "Jallavik.DMSMenu.RequestCheckIn(this.href);Jallavik.DMSMenu.DestroyMenu();return false;";
            return myMenuItem;
        }

        /// <summary>
        /// Clockwise rotation sorts at 109 and the counter-clockwise item at 110. Both post to the
        /// rotate actions in MenuActions.
        /// </summary>
        private dmsMenuItem GetMenuItemRotateCW()
        {
            dmsMenuItem myMenuItem = new dmsMenuItem();
            ContentAPI myContemtApi = new ContentAPI();
            Jallavik.Cms.Common.EkMessageHelper HelperObject = myContemtApi.EkMsgRef;
            myMenuItem.menuItemType = dmsMenuItemMenuItemType.DmsMenuRotateCW;
            myMenuItem.label = MessageHelper.GetMessage(Enum.GetName(typeof(dmsMenuItemMenuItemType), dmsMenuItemMenuItemType.DmsMenuRotateCW));
            myMenuItem.group = "100";
            myMenuItem.order = "9";
            myMenuItem.href = myContemtApi.ApplicationPath + "DmsMenu/menuActions/MenuActions.aspx?action=rotatecw&contentId=" + ContentId +
                                                "&LangType=" + ContentLanguage + "&folderId=" + FolderId + "&redirectBack=true&menuType=" + MenuType.ToString();
            // The script updates the thumbnail element whose id is "TellaraGalleryThumb" followed by
            // the content id.
            myMenuItem.onclick = "Jallavik.DMSMenu.ModifyImage(this.href, 'TellaraGalleryThumb" + ContentId + "');Jallavik.DMSMenu.HideMenu(); return false;";
            return myMenuItem;
        }
        /// <summary>
        /// Analytics report link for type 3333 content. Group 100 order 9 gives it the same sort
        /// key as clockwise rotation, 109.
        /// </summary>
        private dmsMenuItem GetMenuItemEntryAnalytics()
        {
            dmsMenuItem myMenuItem = new dmsMenuItem();
            EkMessageHelper HelperObject = m_ContentApi.EkMsgRef;
            myMenuItem.menuItemType = dmsMenuItemMenuItemType.DmsMenuViewAnalytics;
            myMenuItem.label = MessageHelper.GetMessage(Enum.GetName(typeof(dmsMenuItemMenuItemType), dmsMenuItemMenuItemType.DmsMenuViewAnalytics));
            myMenuItem.group = "100";
            myMenuItem.order = "9";
            myMenuItem.href = m_ContentApi.ApplicationPath + "Commerce/reporting/analytics.aspx?LangType="+ContentLanguage+"&id=" + ContentId;
            return myMenuItem;

        }

        private dmsMenuItem GetMenuItemRotateCCW()
        {
            dmsMenuItem myMenuItem = new dmsMenuItem();
            ContentAPI myContentApi = new ContentAPI();
            Jallavik.Cms.Common.EkMessageHelper HelperObject = myContentApi.EkMsgRef;
            myMenuItem.menuItemType = dmsMenuItemMenuItemType.DmsMenuRotateCCW;
            myMenuItem.label = MessageHelper.GetMessage(Enum.GetName(typeof(dmsMenuItemMenuItemType), dmsMenuItemMenuItemType.DmsMenuRotateCCW));
            myMenuItem.group = "100";
            myMenuItem.order = "10";
            myMenuItem.href = myContentApi.ApplicationPath + "DmsMenu/menuActions/MenuActions.aspx?action=rotateccw&contentId=" + ContentId +
                                                "&LangType=" + ContentLanguage + "&folderId=" + FolderId + "&redirectBack=true&menuType=" + MenuType.ToString();
            myMenuItem.onclick = "Jallavik.DMSMenu.ModifyImage(this.href, 'TellaraGalleryThumb" + ContentId + "');Jallavik.DMSMenu.HideMenu(); return false;";
            return myMenuItem;
        }

        /// <summary>
        /// Site administrators get exactly the Admin value, which replaces any per-content flags.
        /// Everyone else gets the flags loaded for ContentId.
        /// </summary>
        private void GetUserPermission(long userId)
        {
            Jallavik.Cms.API.User.User isAdminContent = new Jallavik.Cms.API.User.User();
            ContentAPI refreshContent = new ContentAPI();

            if (isAdminContent.IsAdmin())
            {
                UserPermissions = ContentAPI.userPermissions.Admin;
            }
            else
            {
                UserPermissions = refreshContent.GetUserPermissionsForContent(ContentId);
            }
        }

        /// <summary>
        /// Loads the published version in the constructor's language into m_ContentData and maps it
        /// to the serializable content item. Any exception during loading returns null, and so does
        /// a null result; GetContent then shows an empty menu. Status letters A, O, I, S, M, P, T
        /// and D map to their cases; any other letter leaves status at its default.
        /// </summary>
        private dmsContentItem GetContentState(long contentId)
        {
            ContentAPI myContentApi = new ContentAPI();
            myContentApi.ContentLanguage = ContentLanguage;
            Jallavik.Cms.Common.ContentRequest myContentRequest = new Jallavik.Cms.Common.ContentRequest();

            dmsContentItem myContentState;
            try
            {
                // Only the published version is read here. The admin checked-out branch of
                // GetContent reads the staged version separately.
                m_ContentData = myContentApi.GetContentById(contentId, ContentAPI.ContentResultType.Published);
            }
            catch (Exception)
            {
                return null;
            }
            if (m_ContentData != null)
            {
                myContentState = new dmsContentItem();
                myContentState.id = contentId.ToString();
                myContentState.title = m_ContentData.Title;
                if (m_ContentData.IsPublished)
                {
                    myContentState.published = true;
                }
                else
                {
                    myContentState.published = false;
                }
                switch (m_ContentData.Status)
                {
                    case "A":
                        myContentState.status = dmsContentItemStatus.approved;
                        break;
                    case "O":
                        myContentState.status = dmsContentItemStatus.checkedOut;
                        break;
                    case "I":
                        myContentState.status = dmsContentItemStatus.checkedIn;
                        break;
                    case "S":
                        myContentState.status = dmsContentItemStatus.submittedForApproval;
                        break;
                    case "M":
                        myContentState.status = dmsContentItemStatus.markedForDeletion;
                        break;
                    case "P":
                        myContentState.status = dmsContentItemStatus.pendingGoLiveDate;
                        break;
                    case "T":
                        myContentState.status = dmsContentItemStatus.awaitingCompletionOfAssociatedTasks;
                        break;
                    case "D":
                        myContentState.status = dmsContentItemStatus.pendingDeletion;
                        break;
                    default:
                        break;
                }
                myContentState.contentType = m_ContentData.Type.ToString();
                myContentState.contentSubType = ((int)m_ContentData.SubType).ToString();
                // ContentSubType is overwritten here, so the subtype tests in the builders see the
                // loaded content's subtype and not the constructor default.
                ContentSubType = m_ContentData.SubType;
                myContentState.languageId = m_ContentData.LanguageId.ToString();
                myContentState.languageLabel = m_ContentData.LanguageDescription;

            }
            else
            {
                myContentState = null;
            }
            return myContentState;
        }

        /// <summary>
        /// True when the user holds either the edit-content role or the approve-publish role.
        /// </summary>
        private bool CanUserSync()
        {
            ContentAPI myContentApi = new ContentAPI();
            bool hasPermission = false;

            hasPermission = myContentApi.IsARoleMember(EkEnumeration.CmsRoleIds.EditContent, UserId, false)
                             || myContentApi.IsARoleMember(EkEnumeration.CmsRoleIds.ApprovePublish, UserId, false);
            return hasPermission;
        }

        /// <summary>
        /// Records whether the user may edit content that has already been submitted. The edit and
        /// approval builders read the result when they write pullapproval, so it must run before
        /// them.
        /// </summary>
        private void CanUserEditSumbit()
        {
            ContentAPI myContentApi = new ContentAPI();

            PermissionData myPermissionData = new PermissionData();
            myPermissionData = myContentApi.LoadPermissions(ContentId, "content", ContentAPI.PermissionResultType.Content);
            if (myPermissionData.CanEditSumit)
            {
                UserCanEditSubmit = true;
            }
            else
            {
                UserCanEditSubmit = false;
            }
        }

        /// <summary>
        /// Compares the content state's current user with UserId. As a side effect it stores that
        /// current user as the checkout holder, even when the two differ, and
        /// GetMenuItemRequestCheckIn later sends that id.
        /// </summary>
        private bool IsUserContentSubmitter()
        {
            ContentAPI myContentApi = new ContentAPI();
            ContentStateData myContentStateData = new ContentStateData();
            bool myReturnValue = false;
            myContentStateData = myContentApi.GetContentState(ContentId);
            m_CheckedOutUserId = myContentStateData.CurrentUserId;
            if (myContentStateData.CurrentUserId == UserId)
            {
                myReturnValue = true;
            }
            else
            {
                myReturnValue = false;
            }
            return myReturnValue;
        }

        /// <summary>
        /// True when the user holds the folder user admin role for FolderId.
        /// </summary>
        private bool IsUserFolderAdmin()
        {
            ContentAPI myContentApi = new ContentAPI();
            bool hasPermission = false;

            hasPermission = myContentApi.IsARoleMemberForFolder_FolderUserAdmin(FolderId, UserId, false);
            return hasPermission;
        }

        /// <summary>
        /// Approve plus publish gives lastApprover, and approve alone gives nextApprover. Without
        /// approve the result is notApprover, even when publish is granted.
        /// </summary>
        private approvers IsUserApprover()
        {
            ContentAPI myContentApi = new ContentAPI();
            PermissionData myPermissionData = new PermissionData();
            approvers myReturnValue = approvers.notApprover;
            myPermissionData = myContentApi.LoadPermissions(ContentId, "content", ContentAPI.PermissionResultType.Content);
            if (myPermissionData.CanApprove)
            {
                if (myPermissionData.CanPublish)
                {
                    myReturnValue = approvers.lastApprover;
                }
                else
                {
                    myReturnValue = approvers.nextApprover;
                }
            }
            else
            {
                myReturnValue = approvers.notApprover;
            }
            return myReturnValue;
        }
        #endregion

        #region Helper Private

        /// <summary>
        /// Copy is refused only in the favorites menu.
        /// </summary>
        private bool IsCopyAllowed()
        {
            bool isCopyAllowed = true;
            if (MenuType == jallavikDmsMenuMenuType.Favorites)
            {
                isCopyAllowed = false;
            }
            return isCopyAllowed;
        }

        /// <summary>
        /// True only when all of these hold: the community group id is positive, the group allows
        /// distribution to the site, the user is the group admin or has the Admin flag, and the
        /// user is not a membership user. A group id of 0 returns false without any lookup.
        /// </summary>
        private bool IsDistributeAllowed()
        {
            bool isAllowed = false;

            if (CommunityGroupId > 0)
            {
                Jallavik.Cms.Community.CommunityGroupAPI capi = new Jallavik.Cms.Community.CommunityGroupAPI();
                // The group record supplies both the distribution setting and the group admin.
                CommunityGroupData communityGroupData = capi.GetCommunityGroupByID(CommunityGroupId);

                if (communityGroupData.EnableDistributeToSite)
                {
                    if (communityGroupData.GroupAdmin.Id == UserId || (UserPermissions & ContentAPI.userPermissions.Admin) == ContentAPI.userPermissions.Admin)
                    {
                        Jallavik.Cms.API.User.User userApi = new Jallavik.Cms.API.User.User();
                        UserData userData = userApi.GetUser(UserId, false, false);

                        // membership users may not distribute
                        if (!userData.IsMemberShip)
                        {
                            isAllowed = true;
                        }
                    }
                }
            }
            return isAllowed;
        }

        /// <summary>
        /// Community group, community user and favorites count as community menus. Workarea and
        /// taxonomy do not.
        /// </summary>
        private bool IsDmsCommunityMenu()
        {
            return (MenuType == jallavikDmsMenuMenuType.CommunityUser || MenuType == jallavikDmsMenuMenuType.Favorites || MenuType == jallavikDmsMenuMenuType.CommunityGroup);
        }
        #endregion


        /// <summary>
        /// Builds the base URL for office links: scheme, host, site name, a root segment
        /// ekdavroot_{user id}_{unique id}_{language}, then the folder path and a trailing slash.
        /// For folder path \Docs\Reports, user 5 and language 1033, the tail is
        /// /ekdavroot_5_{unique id}_1033/Docs/Reports/. An empty folder path returns the root
        /// alone.
        /// </summary>
        private string GetFolderPath(long Id)
        {
            ContentAPI myContentApi = new ContentAPI();
            SiteAPI myAPI = new SiteAPI();
            string myReturnValue = "ekdavroot";
            string siteName, davroot;

            // Leading and trailing slashes are trimmed, so "/site/" becomes "site" before it is
            // rejoined with single slashes.
            siteName = myAPI.SitePath.ToString().TrimEnd('/').TrimStart('/');
            davroot = myReturnValue.TrimEnd('/').TrimStart('/');

            // When the ek_UseOffloadingSSL setting is true the scheme is always https. Otherwise
            // the current request's scheme is used.
            if (EkFunctions.GetConfigBoolean("ek_UseOffloadingSSL", false))
            {
                string UseOffloadingSSLScheme = string.Empty;
                UseOffloadingSSLScheme = "https";
                 myReturnValue = UseOffloadingSSLScheme
                        + System.Uri.SchemeDelimiter
                        + System.Web.HttpContext.Current.Request.Url.Authority
                        + "/" + siteName
                        + "/" + davroot + "_" + myAPI.UserId + "_" + myAPI.UniqueId + "_" + ContentLanguage.ToString() + "/";
            }
            else
            {
                myReturnValue = System.Web.HttpContext.Current.Request.Url.Scheme
                        + System.Uri.SchemeDelimiter
                        + System.Web.HttpContext.Current.Request.Url.Authority
                        + "/" + siteName
                        + "/" + davroot + "_" + myAPI.UserId + "_" + myAPI.UniqueId + "_" + ContentLanguage.ToString() + "/";
            }

            // Backslashes become slashes and a leading slash is dropped, so \Docs\Reports becomes
            // Docs/Reports.
            string libPath = myContentApi.EkContentRef.GetFolderPath(Id);
            libPath = libPath.Replace(@"\", "/");
            libPath = libPath.TrimStart('/');
            libPath = libPath.Replace(@"\\", "/");
            if (libPath.Length > 0)
            {
                libPath = myReturnValue + libPath + "/";
            }
            else
            {
                libPath = myReturnValue;
            }

            return libPath;
        }

        #region Xslt Resolver
        /// <summary>
        /// Returns a reader over the stylesheet text. A non-empty cached copy is used when present.
        /// Otherwise the file is read from disk and cached with a dependency on that file.
        /// LoadXsltFromDisk throws when the file is missing, and that exception reaches the caller
        /// of GetDmsMenu.
        /// </summary>
        private StringReader GetXsltResolver()
        {
            String xsltContentString = String.Empty;
            StringReader s = null;
            LoadXsltFromCache(ref xsltContentString);

            // An empty string means there was no usable cache entry.
            if (xsltContentString.Length == 0)
            {
                Uri cacheDependency = LoadXsltFromDisk(ref xsltContentString);
                if (cacheDependency != null)
                {
                    CacheString(cacheDependency, xsltContentString, cacheDependency);
                    s = new StringReader(xsltContentString);
                }
                else
                {
                    s = null;
                }
            }
            else
            {
                s = new StringReader(xsltContentString);
            }
            return s;
        }
        #endregion

        #region Cache Functions

        // Loads the XsltContentString from the cache
        private void LoadXsltFromCache(ref string xsltContentString)
        {
            // The cache key is the stylesheet's absolute URI. A missing entry leaves the string
            // empty, so the caller falls through to the disk read.
            object text = ((object)System.Web.HttpRuntime.Cache.Get(XsltLocation.AbsoluteUri));
            if (text != null)
            {
                xsltContentString = (string)System.Web.HttpRuntime.Cache.Get(XsltLocation.AbsoluteUri);
            }
        }

        private Uri LoadXsltFromDisk(ref string xsltContentString)
        {
            // Loads the Xslt stylesheet into a string and
            // returns a file cache dependency for it
            Uri cacheDependency = null;

            // File.Exists checks the local path, and the text is then read through WebRequest on
            // the file URI.
            if (File.Exists(XsltLocation.LocalPath))
            {
                WebRequest myRequest = WebRequest.Create(XsltLocation.AbsoluteUri);
                WebResponse httpResponse = myRequest.GetResponse();
                StreamReader myStreamReader = new StreamReader(httpResponse.GetResponseStream());
                xsltContentString = myStreamReader.ReadToEnd();
                // The dependency URI is rebuilt from the same absolute URI, so the cache key and
                // the dependency point to the same file.
                cacheDependency = new Uri((string)(XsltLocation.AbsoluteUri));
                myStreamReader.Close();
            }
            else
            {
                // Fail if the Xslt was not found
                string message = "Configuration error: the Xslt specified cannot be loaded from '" + XsltLocation.AbsoluteUri + "'";
                cacheDependency = null;
                // The exception names the stylesheet URI and propagates through GetXsltResolver to
                // the caller of GetDmsMenu.
                throw new FileNotFoundException(message);
            }

            return cacheDependency;
        }

        /// <summary>
        /// The file dependency evicts the entry when the stylesheet file changes after insertion.
        /// Otherwise the entry expires CacheTimeSpan seconds after insertion (seven days by
        /// default), with no sliding renewal.
        /// </summary>
        private void CacheString(Uri cacheKey, string cacheString, Uri cacheDependency)
        {
            // Use a file path cache dependency
            System.Web.Caching.CacheDependency fileDependency = new System.Web.Caching.CacheDependency(cacheDependency.LocalPath, System.DateTime.UtcNow);
            System.Web.HttpRuntime.Cache.Insert(cacheKey.AbsoluteUri, cacheString, fileDependency, System.DateTime.UtcNow.AddSeconds(CacheTimeSpan), System.Web.Caching.Cache.NoSlidingExpiration);

        }
        #endregion

        /// <summary>
        /// Runs the procedure with the request's content language set to languageId, then restores
        /// the previous language in finally. An exception inside the procedure therefore cannot
        /// leave the request in the wrong language.
        /// </summary>
        internal static void UsingLanguage(EkRequestInformation reqInfo, int languageId, System.Action procedure)
        {
            int oldLanguage = reqInfo.ContentLanguage;
            try
            {
                reqInfo.ContentLanguage = languageId;
                procedure();
            }
            finally
            {
                reqInfo.ContentLanguage = oldLanguage;
            }
        }

        #region Enums

        private enum approvals
        {
            approved,
            notApproved
        }

        /// <summary>
        /// The approval level computed by IsUserApprover and used to choose the items in
        /// GetMenuItemsApproveDecline.
        /// </summary>
        private enum approvers
        {
            notApprover,
            nextApprover,
            // user has access to approve pending content at all levels
            // in this case, we approve the content & skip the approval process
            lastApprover
        }

        private enum statuses
        {
            checkedIn,
            checkedOut
        }

        #endregion
    }
}
