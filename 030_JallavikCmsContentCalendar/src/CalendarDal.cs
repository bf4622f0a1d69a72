/*
 * Creates, updates, deletes and reads calendars, which are stored as content folders of folder
 * type 8 whose XML configuration is the web event smartform id. Writes go through a lazily created
 * EkContent, and BuildFolderRequest turns a WebCalendarData into the FolderRequest used to add or
 * update the folder. After an add, metadata, approval method and template lists are applied in
 * follow-up calls keyed by the new folder id, so the folder must exist before those steps run.
 * Three paths swap UserId and CallerId to a fixed id for one operation and then write saved values
 * back. Listing bypasses EkContent and runs a paged query over ADO.NET, mapping rows back by
 * column name.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.Common;
using System.Data.SqlClient;
using System.Linq;
using Jallavik.Cms.Common;
using Jallavik.Cms.Common.Calendar;
using Jallavik.Cms.Content;
using Jallavik.Cms.DataIO;
using Microsoft.VisualBasic;

namespace Jallavik.Cms.Content.Calendar
{
    /// <summary>
    /// Calendar data access built on EkDataAccess; every member works from the inherited request
    /// information m_objRI, either directly or through EkContentRef.
    /// </summary>
    public class CalendarDal : EkDataAccess
    {
        private const string GET_CALENDAR_PROC = "cms_getCalendar";
        /// <summary>
        /// Created on first read of EkContentRef and reused for every later call on this instance.
        /// </summary>
        private EkContent ekContent;

        public CalendarDal(EkRequestInformation requestInformation) : base(requestInformation)
        {
        }

        /// <summary>
        /// Builds the EkContent from m_objRI only on first use. Assigning RequestInformation
        /// afterwards does not rebuild the cached instance.
        /// </summary>
        protected EkContent EkContentRef
        {
            get
            {
                if (ekContent == null)
                {
                    ekContent = new EkContent(m_objRI);
                }
                return ekContent;
            }
        }

        /// <summary>
        /// The setter replaces m_objRI; GetList, GetPublicCalendarData(long) and CanUserEdit read
        /// it through this property.
        /// </summary>
        public EkRequestInformation RequestInformation
        {
            get
            {
                return m_objRI;
            }
            set
            {
                m_objRI = value;
            }
        }

        /// <summary>
        /// Creates a calendar folder inside a group's or user's workspace. The workspace taxonomy
        /// is looked up by the path backslash plus owner id, with 2 for groups and 1 for users, and
        /// its FolderId becomes the calendar's parent. If a folder with the calendar's name already
        /// exists there, nothing is created and the id left in newCalendarId by
        /// DoesFolderExistsWithName (initially 0) is returned. Returns -1 when the taxonomy is not
        /// found or its folder id is not positive.
        /// </summary>
        public virtual long AddCalendar(WebCalendarData calendar, EkEnumeration.WorkSpace ownerType, long ownerId)
        {
            TaxonomyRequest request = new TaxonomyRequest();
            request.IncludeItems = false;
            // Items are not requested; only the taxonomy's FolderId is used below.
            request.PageSize = 10;
            // For any owner type other than Group or User, TaxonomyId and TaxonomyType keep their
            // defaults and ReadTaxonomy decides the outcome.
            if (ownerType == EkEnumeration.WorkSpace.Group)
            {
                request.TaxonomyId = EkContentRef.GetTaxonomyIdByPath("\\" + ownerId.ToString(), 2);
                request.TaxonomyType = EkEnumeration.TaxonomyType.Group;
            }
            else if (ownerType == EkEnumeration.WorkSpace.User)
            {
                request.TaxonomyId = EkContentRef.GetTaxonomyIdByPath("\\" + ownerId.ToString(), 1);
                request.TaxonomyType = EkEnumeration.TaxonomyType.User;
            }
            TaxonomyData data = EkContentRef.ReadTaxonomy(ref request);
            if (data != null)
            {
                long parentId = data.FolderId;
                // A folder id of 0 or below means the workspace has no folder, so control falls
                // through to the -1 return.
                if (parentId > 0L)
                {
                    // Set before the name check so BuildFolderRequest later copies this parent
                    // into ParentId, MetaInheritedFrom and AliasInheritedFrom.
                    calendar.ParentId = parentId;
                    long newCalendarId = 0L;
                    if (!EkContentRef.DoesFolderExistsWithName(calendar.Name, parentId, ref newCalendarId))
                    {
                        // The community templates for the owner type are searched for the first
                        // one whose sub-type is Calendar. Its file name becomes the folder's
                        // template; with no match the file name is empty and no template is linked
                        // after the add.
                        List<TemplateData> communityTemplates = new List<TemplateData>();
                        if (ownerType == EkEnumeration.WorkSpace.Group)
                        {
                            communityTemplates.AddRange(EkContentRef.GetCommunityTemplate(EkEnumeration.TemplateType.Group));
                        }
                        else if (ownerType == EkEnumeration.WorkSpace.User)
                        {
                            communityTemplates.AddRange(EkContentRef.GetCommunityTemplate(EkEnumeration.TemplateType.User));
                        }
                        TemplateData calendarTemplate = communityTemplates.Find(delegate(TemplateData t) {
                            return t.SubType == EkEnumeration.TemplateSubType.Calendar;
                        });
                        if (calendarTemplate != null)
                        {
                            calendar.TemplateFileName = calendarTemplate.FileName;
                        }
                        else
                        {
                            calendar.TemplateFileName = "";
                        }
                        // The new calendar is private, marked as a community folder, and has
                        // Inherited set to false.
                        calendar.PrivateContent = true;
                        calendar.Inherited = false;
                        calendar.IsCommunityFolder = true;
                        // Only UserId is saved. After the add, that saved value is written back to
                        // both UserId and CallerId, so CallerId ends equal to the old UserId
                        // rather than its own earlier value.
                        long oldUserId = EkContentRef.RequestInformation.UserId;
                        EkContentRef.RequestInformation.UserId = 0x11BFE98;
                        EkContentRef.RequestInformation.CallerId = 0x11BFE98;
                        // Calls the FolderRequest overload directly, so the metadata, approval
                        // method and template-list steps of the WebCalendarData overload do not
                        // run here; the metadata update during the folder add is also bypassed.
                        FolderRequest calendarData = BuildFolderRequest(calendar);
                        calendarData.ByPassMetadataUpateforFolder = true;
                        newCalendarId = this.AddCalendar(calendarData);
                        EkContentRef.RequestInformation.UserId = oldUserId;
                        EkContentRef.RequestInformation.CallerId = oldUserId;
                        // Links the found Calendar template to the new folder id; this needs the
                        // id returned by the add above.
                        if (calendarTemplate != null)
                        {
                            Collection collection = new Collection();
                            collection.Add(calendarTemplate.Id, "TemplateID", null, null);
                            collection.Add(newCalendarId, "FolderID", null, null);
                            EkContentRef.LinkTemplateToFolderv2_0(collection);
                        }
                        // Each share entry has the form "folderId,level". A group whose Enroll
                        // flag is false gets level 0; every other case, including all user
                        // workspaces and enrollable groups, gets level 2. Example: new id 57 in a
                        // non-enrollable group gives "57,0", in a user workspace "57,2". The group
                        // is fetched through ObjectFactory with this instance's
                        // RequestInformation.
                        List<string> shareList = new List<string>();
                        bool addDefaultPermission = false;
                        if ((ownerType == EkEnumeration.WorkSpace.Group) && (!ObjectFactory.GetCommunityGroup(this.RequestInformation).GetGroup(ownerId).Enroll))
                        {
                            shareList.Add(newCalendarId.ToString() + ",0");
                            addDefaultPermission = true;
                        }
                        if (!addDefaultPermission)
                        {
                            shareList.Add(newCalendarId.ToString() + ",2");
                        }
                        EkContentRef.SetWorkSpaceShare(ownerId, ownerType, shareList);
                    }
                    // Reached both after a new folder is created and when a folder with the same
                    // name already existed.
                    return newCalendarId;
                }
            }
            return -1L;
        }

        /// <summary>
        /// Runs the WebCalendarData add, optionally under the fixed id. When impersonate is true,
        /// the saved UserId is written back to both UserId and CallerId afterwards; when it is
        /// false the request information is left untouched.
        /// </summary>
        public virtual long AddCalendar(WebCalendarData calendarData, bool impersonate)
        {
            long currentUserId = EkContentRef.RequestInformation.UserId;
            if (impersonate)
            {
                EkContentRef.RequestInformation.UserId = 0x11BFE98;
                EkContentRef.RequestInformation.CallerId = 0x11BFE98;
            }
            long newCalendarId = this.AddCalendar(calendarData);
            if (impersonate)
            {
                EkContentRef.RequestInformation.UserId = currentUserId;
                EkContentRef.RequestInformation.CallerId = currentUserId;
            }
            return newCalendarId;
        }

        /// <summary>
        /// Adds the folder through the FolderRequest overload, then applies settings a
        /// FolderRequest does not carry, each keyed by the returned FolderId: explicit metadata
        /// fields, approval method and the template list. Returns that folder id.
        /// </summary>
        public virtual long AddCalendar(WebCalendarData calendarData)
        {
            FolderRequest calendarRequest = BuildFolderRequest(calendarData);
            calendarRequest.FolderId = this.AddCalendar(calendarRequest);
            // Metadata is assigned only when the calendar does not inherit it, has at least one
            // field, and the add returned a positive id. Each field is assigned with its Required
            // flag, then all collected ids are activated in one call.
            if (!calendarData.IsMetaInherited && (calendarData.FolderMetadata != null) && (calendarData.FolderMetadata.Length != 0) && (calendarRequest.FolderId > 0L))
            {
                List<long> metaList = new List<long>();
                foreach (ContentMetaData meta in calendarData.FolderMetadata)
                {
                    metaList.Add(meta.Id);
                    ekContent.AssignFieldToFolder(calendarRequest.FolderId, meta.Id, true, meta.Required);
                }
                ekContent.ActivateMetadataToFolder(calendarRequest.FolderId, metaList.ToArray());
            }
            // Only an approval method of 1 is written here; any other value is left to whatever
            // the folder add set.
            if (calendarData.ApprovalMethod == 1)
            {
                Collection options = new Collection();
                options.Add(calendarRequest.FolderId, "FolderID", null, null);
                options.Add(calendarData.ApprovalMethod, "ApprovalMethod", null, null);
                EkContentRef.UpdateFolderApprovalMethod(options);
            }
            // When templates are not inherited, the allowed list is the calendar's own
            // FolderTemplates, or the parent's enabled templates when that is null. TemplateId is
            // appended if no listed template has it. Example: list {4, 9} with TemplateId 12 gives
            // {4, 9, 12}; with TemplateId 9 the list stays {4, 9}. TemplateId is then set as the
            // folder's default and linked to it.
            if (!calendarData.IsTemplateInherited)
            {
                Collection templates = new Collection();
                bool useDefaultTemplate = true;
                TemplateData[] templateData = null;
                if (calendarData.FolderTemplates == null)
                {
                    templateData = EkContentRef.GetEnabledTemplatesByFolder(calendarData.ParentId);
                }
                else
                {
                    templateData = calendarData.FolderTemplates;
                }
                foreach (TemplateData template in templateData)
                {
                    templates.Add(template.Id, null, null, null);
                    if (calendarData.TemplateId == template.Id)
                    {
                        useDefaultTemplate = false;
                    }
                }
                if (useDefaultTemplate)
                {
                    templates.Add(calendarData.TemplateId, null, null, null);
                }
                EkContentRef.UpdateFolderTemplateList(calendarRequest.FolderId, calendarData.TemplateId, templates);
                Collection linkOptions = new Collection();
                linkOptions.Add(calendarData.TemplateId, "TemplateID", null, null);
                linkOptions.Add(calendarRequest.FolderId, "FolderID", null, null);
                EkContentRef.LinkTemplateToFolderv2_0(linkOptions);
            }
            return calendarRequest.FolderId;
        }

        /// <summary>
        /// Forces folder type 8, XML not inherited and the web event smartform id as XML
        /// configuration, whatever the caller set. The new id comes back through the ref
        /// parameter's FolderId.
        /// </summary>
        public virtual long AddCalendar(FolderRequest calendarData)
        {
            calendarData.FolderType = 8;
            calendarData.IsDomainFolder = calendarData.IsDomainFolder;
            calendarData.DomainProduction = calendarData.DomainProduction;
            calendarData.DomainStaging = calendarData.DomainStaging;
            calendarData.XmlInherited = false;
            calendarData.XmlConfiguration = WebCalendar.WebEventSmartformId.ToString();
            EkContentRef.AddContentFolderv2_0(ref calendarData);
            return calendarData.FolderId;
        }

        /// <summary>
        /// Updates an existing calendar folder identified by calendarData.Id. Unlike the add path,
        /// the approval method is always written, whatever its value. Template handling depends on
        /// inheritance and on whether FolderTemplates is supplied.
        /// </summary>
        public virtual void SaveCalendar(WebCalendarData calendarData)
        {
            FolderRequest calendarRequest = BuildFolderRequest(calendarData);
            EkContentRef.UpdateFolder(calendarRequest);
            Collection options = new Collection();
            options.Add(calendarRequest.FolderId, "FolderID", null, null);
            options.Add(calendarData.ApprovalMethod, "ApprovalMethod", null, null);
            EkContentRef.UpdateFolderApprovalMethod(options);
            if (!calendarData.IsTemplateInherited)
            {
                Collection templates = new Collection();
                bool useDefaultTemplate = true;
                // With explicit FolderTemplates, the default is matched against them by
                // TemplateId.
                if (calendarData.FolderTemplates != null)
                {
                    foreach (TemplateData template in calendarData.FolderTemplates)
                    {
                        templates.Add(template.Id, null, null, null);
                        if (calendarData.TemplateId == template.Id)
                        {
                            useDefaultTemplate = false;
                        }
                    }
                }
                else
                {
                    // Without FolderTemplates, the folder's currently enabled templates are kept,
                    // and the default is matched by TemplateFileName. A match overwrites
                    // calendarData.TemplateId with that template's id, so the caller's object is
                    // changed.
                    TemplateData[] availableTemplates = EkContentRef.GetEnabledTemplatesByFolder(calendarData.Id);
                    foreach (TemplateData template in availableTemplates)
                    {
                        templates.Add(template.Id, null, null, null);
                        if (calendarData.TemplateFileName == template.FileName)
                        {
                            calendarData.TemplateId = template.Id;
                            useDefaultTemplate = false;
                        }
                    }
                }
                // The default is appended only when it matched no listed template and is a
                // positive id. Example: TemplateId 0 with no match adds nothing and leaves the
                // list as built above.
                if (useDefaultTemplate && (calendarData.TemplateId > 0L))
                {
                    templates.Add(calendarData.TemplateId, null, null, null);
                }
                EkContentRef.UpdateFolderTemplateList(calendarRequest.FolderId, calendarData.TemplateId, templates);
                Collection templateLinkOptions = new Collection();
                templateLinkOptions.Add(calendarData.TemplateId, "TemplateID", null, null);
                templateLinkOptions.Add(calendarRequest.FolderId, "FolderID", null, null);
                EkContentRef.LinkTemplateToFolderv2_0(templateLinkOptions);
            }
            else
            {
                // When templates are inherited, every template currently enabled on this folder is
                // deleted through a separate EkContentRW built from m_objRI. The folder is then
                // flagged to inherit templates.
                EkContentRW dbAccess = new EkContentRW(m_objRI);
                foreach (TemplateData template in EkContentRef.GetEnabledTemplatesByFolder(calendarData.Id))
                {
                    dbAccess.DeleteFolderTemplatev2_0(template.Id, calendarData.Id);
                }
                dbAccess.UpdateTemplateInheritance(calendarData.Id, Convert.ToBoolean(true));
            }
        }

        /// <summary>
        /// Calendars are folders, so deletion is a delete of the folder with this id.
        /// </summary>
        public virtual void DeleteCalendar(long calendarId)
        {
            EkContentRef.DeleteFolderById(calendarId);
        }

        /// <summary>
        /// Runs a paged list query using the connection string from RequestInformation. The
        /// criteria fills the command from the column map and the view name "cms_CalendarListView".
        /// The reader is expected to return two result sets: calendar rows first, then one row
        /// whose first column is the total count, which is stored in
        /// criteria.PagingInfo.TotalRecords. CloseConnection closes the connection when the reader
        /// is disposed.
        /// </summary>
        public virtual List<WebCalendarData> GetList(WebCalendarCriteria criteria)
        {
            List<WebCalendarData> calendars = new List<WebCalendarData>();
            Dictionary<WebCalendarProperty, string> columnMap = this.GetColumnMap();
            using (SqlConnection con = new SqlConnection(this.RequestInformation.ConnectionString))
            {
                using (SqlCommand cmd = con.CreateCommand())
                {
                    criteria.PopulateCommand(cmd, columnMap, "cms_CalendarListView");
                    con.Open();
                    using (DbDataReader reader = cmd.ExecuteReader(CommandBehavior.CloseConnection))
                    {
                        while (reader.Read())
                        {
                            calendars.Add(this.GetCalendarDataFromReader(reader));
                        }
                        // Moves to the count result set; GetInt32(0) below reads its first row, so
                        // a missing second set makes the read fail.
                        reader.NextResult();
                        reader.Read();
                        criteria.PagingInfo.TotalRecords = reader.GetInt32(0);
                    }
                }
            }
            return calendars;
        }

        public virtual WebCalendarData GetCalendarData(long calendarId)
        {
            // Reads the full folder under the caller's own identity, unlike
            // GetPublicCalendarData(long).
            return EkContentRef.GetFolderById<WebCalendarData>(calendarId, true, false);
        }

        /// <summary>
        /// For a group whose GroupEnroll check returns false, only Admin, Moderator or Owner
        /// members get a result; anyone else gets null. The workspace folder is found the same way
        /// as in AddCalendar. The first child folder of type 8, in name-ascending order, is read
        /// through the id overload. Returns null when the taxonomy, its folder or any calendar
        /// child is missing.
        /// </summary>
        public virtual WebCalendarData GetPublicCalendarData(EkEnumeration.WorkSpace ownerType, long ownerId)
        {
            if ((ownerType == EkEnumeration.WorkSpace.Group) && (!EkContentRef.GroupEnroll(ownerId)))
            {
                EkEnumeration.GroupMemberStatus memberStatus = EkContentRef.GroupAccess(ownerId);
                if ((memberStatus != EkEnumeration.GroupMemberStatus.Admin) && (memberStatus != EkEnumeration.GroupMemberStatus.Moderator) && (memberStatus != EkEnumeration.GroupMemberStatus.Owner))
                {
                    return null;
                }
            }
            TaxonomyRequest request = new TaxonomyRequest();
            request.IncludeItems = false;
            request.PageSize = 10;
            if (ownerType == EkEnumeration.WorkSpace.Group)
            {
                request.TaxonomyId = EkContentRef.GetTaxonomyIdByPath("\\" + ownerId.ToString(), 2);
                request.TaxonomyType = EkEnumeration.TaxonomyType.Group;
            }
            else if (ownerType == EkEnumeration.WorkSpace.User)
            {
                request.TaxonomyId = EkContentRef.GetTaxonomyIdByPath("\\" + ownerId.ToString(), 1);
                request.TaxonomyType = EkEnumeration.TaxonomyType.User;
            }
            TaxonomyData data = EkContentRef.ReadTaxonomy(ref request);
            if (data != null)
            {
                long parentId = data.FolderId;
                if (parentId > 0L)
                {
                    FolderData[] childrenFolders = EkContentRef.GetChildFolders(parentId, false, EkEnumeration.FolderOrderBy.NameAsc);
                    if (childrenFolders == null)
                    {
                        return null;
                    }
                    foreach (FolderData childFolder in childrenFolders)
                    {
                        if (childFolder.FolderType == 8)
                        {
                            return this.GetPublicCalendarData(childFolder.Id);
                        }
                    }
                }
            }
            return null;
        }

        /// <summary>
        /// Reads the folder under the fixed id with UniqueId 0. The result is a new object with
        /// only Id, Name, Description and FolderType copied; all other fields keep their defaults.
        /// The finally block restores CallerId, UserId and UniqueId each to its own saved value,
        /// even when the read throws. Returns null when the read returns null.
        /// </summary>
        public virtual WebCalendarData GetPublicCalendarData(long calendarId)
        {
            WebCalendarData calendarData = null;
            long currentCallerId = this.RequestInformation.CallerId;
            long currentUserId = this.RequestInformation.UserId;
            int currentUniqueId = this.RequestInformation.UniqueId;
            try
            {
                this.RequestInformation.CallerId = 0x11BFE98;
                this.RequestInformation.UserId = 0x11BFE98;
                this.RequestInformation.UniqueId = 0;
                WebCalendarData data = EkContentRef.GetFolderById<WebCalendarData>(calendarId, true, false);
                if (data != null)
                {
                    calendarData = new WebCalendarData();
                    calendarData.Id = data.Id;
                    calendarData.Name = data.Name;
                    calendarData.Description = data.Description;
                    calendarData.FolderType = data.FolderType;
                }
            }
            finally
            {
                this.RequestInformation.CallerId = currentCallerId;
                this.RequestInformation.UserId = currentUserId;
                this.RequestInformation.UniqueId = currentUniqueId;
            }
            return calendarData;
        }

        /// <summary>
        /// Asks EkContent whether the current RequestInformation.UserId has the "Edit" permission
        /// on the calendar folder, passing the kind "content".
        /// </summary>
        public virtual bool CanUserEdit(long calendarId)
        {
            return EkContentRef.IsAllowed(calendarId, 0, "content", "Edit", RequestInformation.UserId);
        }

        /// <summary>
        /// Copies WebCalendarData fields into a new FolderRequest without touching the instance.
        /// Several fields are inverted or taken from the parent, and the type and XML configuration
        /// are always fixed to the calendar values.
        /// </summary>
        private static FolderRequest BuildFolderRequest(WebCalendarData calendarData)
        {
            FolderRequest calendarRequest = new FolderRequest();
            calendarRequest.FolderId = calendarData.Id;
            calendarRequest.FolderName = calendarData.Name;
            calendarRequest.FolderDescription = calendarData.Description;
            calendarRequest.ParentId = calendarData.ParentId;
            calendarRequest.SiteMapPathInherit = Convert.ToBoolean(calendarData.IsSitemapInherited);
            calendarRequest.SiteMapPath = calendarData.BreadCrumbPath;
            // The boolean becomes an int with inverted sense: IsMetaInherited true gives 0, false
            // gives 1.
            calendarRequest.MetaInherited = calendarData.IsMetaInherited ? 0 : 1;
            // MetaInheritedFrom and AliasInheritedFrom both point at ParentId rather than at any
            // stored source.
            calendarRequest.MetaInheritedFrom = calendarData.ParentId;
            calendarRequest.XmlInherited = false;
            calendarRequest.TemplateFileName = calendarData.TemplateFileName;
            calendarRequest.StyleSheet = calendarData.StyleSheet;
            calendarRequest.TaxonomyInherited = calendarData.IsTaxonomyInherited;
            calendarRequest.CategoryRequired = calendarData.IsCategoryRequired;
            calendarRequest.FolderType = 8;
            // Permission inheritance is inverted here: an inherited calendar sets
            // BreakInheritButton to false.
            calendarRequest.BreakInheritButton = !calendarData.IsPermissionsInherited;
            calendarRequest.AliasInherited = calendarData.IsAliasInherited;
            calendarRequest.AliasInheritedFrom = calendarData.ParentId;
            calendarRequest.AliasRequired = calendarData.AliasRequired;
            // PDF takes precedence when both flags are set. When neither is set, PublishActive
            // keeps its default.
            if (calendarData.PublishPdfActive)
            {
                calendarRequest.PublishActive = "PublishPdfActive";
            }
            else if (calendarData.PublishHtmlActive)
            {
                calendarRequest.PublishActive = "PublishHtmlActive";
            }
            calendarRequest.FlagInherited = calendarData.IsFlagInherited;
            calendarRequest.FlagInheritedFrom = calendarData.FlagInheritedFrom;
            // Flag ids are joined with commas; for example flags with ids 3 and 7 give "3,7". A
            // null or empty array leaves FlagDefIdList at its default.
            if ((calendarData.FolderFlags != null) && (calendarData.FolderFlags.Length != 0))
            {
                calendarRequest.FlagDefIdList = string.Join<long>(",", calendarData.FolderFlags.Select(x => x.Id).ToArray());
            }
            calendarRequest.IsDomainFolder = calendarData.IsDomainFolder;
            calendarRequest.DomainProduction = calendarData.DomainProduction;
            calendarRequest.DomainStaging = calendarData.DomainStaging;
            calendarRequest.XmlConfiguration = WebCalendar.WebEventSmartformId.ToString();
            return calendarRequest;
        }

        /// <summary>
        /// Maps WebCalendarProperty values to column names of the list view;
        /// criteria.PopulateCommand receives the map to build its query. Dictionary.Add throws on a
        /// repeated key, so each property can appear only once. A new dictionary is built on every
        /// call.
        /// </summary>
        private Dictionary<WebCalendarProperty, string> GetColumnMap()
        {
            Dictionary<WebCalendarProperty, string> propertyMap = new Dictionary<WebCalendarProperty, string>();
            propertyMap.Add(WebCalendarProperty.Id, "folder_id");
            propertyMap.Add(WebCalendarProperty.Title, "folder_name");
            propertyMap.Add(WebCalendarProperty.ParentId, "parent_id");
            propertyMap.Add(WebCalendarProperty.Description, "folder_description");
            propertyMap.Add(WebCalendarProperty.Path, "FolderPath");
            propertyMap.Add(WebCalendarProperty.PermissionInherited, "inherit_permissions");
            propertyMap.Add(WebCalendarProperty.PermissionSet, "inherit_permissions_from");
            propertyMap.Add(WebCalendarProperty.XmlInherited, "inherit_xml");
            propertyMap.Add(WebCalendarProperty.XmlSet, "inherit_xml_from");
            propertyMap.Add(WebCalendarProperty.StylesheetName, "style_sheet");
            propertyMap.Add(WebCalendarProperty.ApprovalMethod, "approval_method");
            propertyMap.Add(WebCalendarProperty.IsMetaInherited, "inherit_metadata");
            propertyMap.Add(WebCalendarProperty.MetaInheritedSet, "inherit_metadata_from");
            propertyMap.Add(WebCalendarProperty.StagingHostDomainName, "staginghost_domain_name");
            propertyMap.Add(WebCalendarProperty.ProductionHostDomainName, "productionhost_domain_name");
            propertyMap.Add(WebCalendarProperty.IsSitemapInherited, "inherit_sitemap");
            propertyMap.Add(WebCalendarProperty.SitemapSet, "inherit_sitemap_from");
            propertyMap.Add(WebCalendarProperty.IsTaxonomyInherited, "inherit_taxonomy");
            propertyMap.Add(WebCalendarProperty.TaxonomySet, "inherit_taxonomy_from");
            propertyMap.Add(WebCalendarProperty.FlagDefinitionInherited, "inherit_flag_def");
            propertyMap.Add(WebCalendarProperty.FlagDefinitionSet, "inherit_flag_def_from");
            propertyMap.Add(WebCalendarProperty.IsCategoryRequired, "category_required");
            propertyMap.Add(WebCalendarProperty.HasChildren, "hasChildren");
            propertyMap.Add(WebCalendarProperty.AliasInherited, "inherit_alias");
            propertyMap.Add(WebCalendarProperty.AliasSet, "inherit_alias_from");
            propertyMap.Add(WebCalendarProperty.AliasRequired, "alias_required");
            propertyMap.Add(WebCalendarProperty.TemplateFileName, "template_fileName");
            propertyMap.Add(WebCalendarProperty.IsTemplateInherited, "inherit_template");
            propertyMap.Add(WebCalendarProperty.TotalContent, "TotalContent");
            propertyMap.Add(WebCalendarProperty.PrivateContent, "private_content");
            propertyMap.Add(WebCalendarProperty.FolderType, "folder_type");
            propertyMap.Add(WebCalendarProperty.IsDomainFolder, "is_domain_folder");
            return propertyMap;
        }

        /// <summary>
        /// Builds a WebCalendarData from the current row by column name, so the view must expose
        /// every column read here. inherit_metadata and inherit_sitemap are each read twice, once
        /// as a whole number and once as a bool.
        /// </summary>
        private WebCalendarData GetCalendarDataFromReader(DbDataReader reader)
        {
            WebCalendarData calendarData = new WebCalendarData();
            calendarData.Id = EkFunctions.ReadDbLong(reader["folder_id"]);
            calendarData.ParentId = EkFunctions.ReadDbLong(reader["parent_id"]);
            calendarData.Name = EkFunctions.ReadDbString(reader["folder_name"]);
            calendarData.Description = EkFunctions.ReadDbString(reader["folder_description"]);
            calendarData.PrivateContent = EkFunctions.ReadDbBool(reader["private_content"]);
            calendarData.NameWithPath = EkFunctions.ReadDbString(reader["FolderPath"]);
            calendarData.FolderType = EkFunctions.ReadDbWholeNumber(reader["folder_type"]);
            calendarData.IsDomainFolder = EkFunctions.ReadDbBool(reader["is_domain_folder"]);
            calendarData.IsPermissionsInherited = EkFunctions.ReadDbBool(reader["inherit_permissions"]);
            calendarData.IsXmlInherited = EkFunctions.ReadDbBool(reader["inherit_xml"]);
            calendarData.StyleSheet = EkFunctions.ReadDbString(reader["style_sheet"]);
            calendarData.ApprovalMethod = EkFunctions.ReadDbWholeNumber(reader["approval_method"]);
            calendarData.MetaInherited = EkFunctions.ReadDbWholeNumber(reader["inherit_metadata"]);
            calendarData.DomainStaging = EkFunctions.ReadDbString(reader["staginghost_domain_name"]);
            calendarData.DomainProduction = EkFunctions.ReadDbString(reader["productionhost_domain_name"]);
            calendarData.SitemapInherited = EkFunctions.ReadDbWholeNumber(reader["inherit_sitemap"]);
            calendarData.IsTaxonomyInherited = EkFunctions.ReadDbBool(reader["inherit_taxonomy"]);
            calendarData.IsFlagInherited = EkFunctions.ReadDbBool(reader["inherit_flag_def"]);
            calendarData.FlagInheritedFrom = EkFunctions.ReadDbLong(reader["inherit_flag_def_from"]);
            calendarData.CategoryRequired = EkFunctions.ReadDbBool(reader["category_required"]);
            calendarData.HasChildren = EkFunctions.ReadDbBool(reader["hasChildren"]);
            calendarData.AliasRequired = EkFunctions.ReadDbBool(reader["alias_required"]);
            calendarData.IsAliasInherited = EkFunctions.ReadDbBool(reader["inherit_alias"]);
            calendarData.TemplateFileName = EkFunctions.ReadDbString(reader["template_fileName"]);
            calendarData.IsMetaInherited = EkFunctions.ReadDbBool(reader["inherit_metadata"]);
            calendarData.IsSitemapInherited = EkFunctions.ReadDbBool(reader["inherit_sitemap"]);
            calendarData.IsTemplateInherited = EkFunctions.ReadDbBool(reader["inherit_template"]);
            // Derived, not read: the style sheet counts as inherited when style_sheet is null or
            // empty.
            calendarData.IsStyleSheetInherited = String.IsNullOrEmpty(calendarData.StyleSheet);
            calendarData.TotalContent = EkFunctions.ReadDbWholeNumber(reader["TotalContent"]);
            return calendarData;
        }
    }
}
