/*
 * Tab state objects that ProfileBase stores in its JSON cookie, plus request shapes for the
 * taxonomy moves in Utilities and simple item records. ProfileData carries the profile identity
 * and open accordion. UserProfileData and GroupProfileData add one state object per tab, and their
 * constructors create each of those tab objects so none starts null. Nested defaults are set in
 * constructors, so Json.NET keeps them for fields missing from the cookie text.
 */
using System;
using System.Collections.Generic;

namespace Jallavik.Profile
{
    public class AccordionData
    {
        public AccordionData(string id, int index)
        {
            this.Id = id;
            this.Index = index;
        }
        public string Id { get; set; }
        public int Index { get; set; }
    }
    /// <summary>
    /// GetRequestData fills all four fields; ProfileId selects this entry from the cookie's list,
    /// and ProfileType holds "User" or "Group".
    /// </summary>
    public class ProfileData
    {
        public string ProfileType { get; set; }
        public long ProfileId { get; set; }
        public string AccordionId { get; set; }
        public int AccordionIndex { get; set; }
    }
    public class UserProfileData : ProfileData
    {
        public UserProfileData()
        {
            // Permission starts as "none" until something assigns it.
            this.Permission = "none";
            this.User = new UserTabData();
            this.Colleagues = new ColleaguesTabData();
            this.Calendar = new CalendarTabData();
            this.Documents = new DocumentsTabData();
            // Favorites is an OptionalTabData, so it starts hidden with IsVisible false.
            this.Favorites = new OptionalTabData();
            this.Groups = new GroupsData();
            this.Photos = new PhotosTabData();
            this.Blog = new BlogData();
        }
        public string Permission { get; set; }
        public UserTabData User { get; set; }
        public BlogData Blog { get; set; }
        public CalendarTabData Calendar { get; set; }
        public ColleaguesTabData Colleagues { get; set; }
        public DocumentsTabData Documents { get; set; }
        public OptionalTabData Favorites { get; set; }
        public GroupsData Groups { get; set; }
        public PhotosTabData Photos { get; set; }
    }
    public class GroupProfileData : ProfileData
    {
        public GroupProfileData()
        {
            this.Permission = "none";
            // A group's main tab is a plain ProfileTabData without the visit flags of UserTabData,
            // and Members reuses the colleagues tab type. GroupName is not set here and starts
            // null.
            this.Group = new ProfileTabData();
            this.Blog = new BlogData();
            this.Calendar = new CalendarTabData();
            this.Documents = new DocumentsTabData();
            this.Members = new ColleaguesTabData();
            this.Photos = new PhotosTabData();
            this.IsGroupAdmin = false;
            this.IsAdmin = false;
            this.IsPrivate = false;
        }
        public bool IsPrivate{ get; set; }
        public string Permission { get; set; }
        public bool IsAdmin { get; set; }
        public bool IsGroupAdmin { get; set; }
        public string GroupName { get; set; }
        public ProfileTabData Group { get; set; }
        public BlogData Blog { get; set; }
        public CalendarTabData Calendar { get; set; }
        public DocumentsTabData Documents { get; set; }
        public ColleaguesTabData Members { get; set; }
        public PhotosTabData Photos { get; set; }
    }
    /// <summary>
    /// Context and Querystring start empty rather than null; TabIndex starts at 0.
    /// </summary>
    public class TabData
    {
        public TabData()
        {
            this.Context = new List<long>();
            this.Querystring = string.Empty;
        }
        public int TabIndex{ get; set; }
        public List<long> Context { get; set; }
        public string Querystring { get; set; }
    }
    public class ProfileTabData : TabData
    {
        public ProfileTabData()
        {
            this.CmsMessagingControl = new CmsMessagingServerControlData();
        }
        public bool NewMessages { get; set; }
        public CmsMessagingServerControlData CmsMessagingControl { get; set; }
    }
    public class UserTabData : ProfileTabData
    {
        public UserTabData()
        {
            this.HasVisited = false;
            this.HasVisitedAfterApproval = false;
        }
        public bool HasVisited { get; set; }

        public bool HasVisitedAfterApproval { get; set; }
    }
    /// <summary>
    /// GroupsData, CalendarTabData and ColleaguesTabData inherit from this, so each of them also
    /// starts hidden.
    /// </summary>
    public class OptionalTabData : TabData
    {
        public OptionalTabData()
        {
            this.IsVisible = false;
        }
        public bool IsVisible{ get; set; }
    }
    public class GroupsData : OptionalTabData
    {
        public bool NewInvites { get; set; }
        public string SearchPath { get; set; }
    }
    public class CalendarTabData : OptionalTabData
    {
        public CalendarMode Mode { get; set; }
        public long EventId { get; set; }
        public string EventDate { get; set; }
    }
    public class ColleaguesTabData : OptionalTabData
    {
        public bool NewInvites { get; set; }
        public string SearchPath { get; set; }
        public bool ForceTabIndex { get; set; }
        public int ForcedTabIndex { get; set; }

    }
    /// <summary>
    /// Mode is not set here, so it takes the enum's zero value; ContentData and GridData are
    /// created so neither is null.
    /// </summary>
    public class DocumentsTabData : TabData
    {
        public DocumentsTabData()
        {
            ContentData = new DocumentsContentData();
            GridData = new DocumentsGridData();
        }
        public DocumentTabMode Mode { get; set; }
        public long FolderId { get; set; }
        public long TaxonomyId { get; set; }
        public DocumentsContentData ContentData { get; set; }
        public DocumentsGridData GridData { get; set; }
    }
    public class DocumentsGridData
    {
        public DocumentsGridData()
        {
            // Grids default to ascending order by content title, with Page and SelectedPage at 0.
            SortOrder = Jallavik.Cms.Controls.OrderByDirection.Ascending;
            SortColumn = Jallavik.Cms.Controls.EkWebControl.TaxonomyItemSortOrder.content_title;
        }
        public long Page { get; set; }
        public Jallavik.Cms.Controls.OrderByDirection SortOrder { get; set; }
        public Jallavik.Cms.Controls.EkWebControl.TaxonomyItemSortOrder SortColumn { get; set; }
        public int SelectedPage { get; set; }

    }
    public class DocumentsContentData
    {
        public DocumentsContentData()
        {
            Id = 0;
            // A new entry points to no item, Id 0, of type Content.
            Type = DocumentTabContentType.Content;
        }
        public long Id { get; set; }
        public DocumentTabContentType Type { get; set; }
    }
    public class PhotosTabData : TabData
    {
        public bool HasPhotos { get; set; }
        public int SelectedPhotoIndex { get; set; }
    }
    public class BlogData
    {
        public BlogData()
        {
            // ScrollToId starts empty; the three ids start at 0.
            ScrollToId = string.Empty;
        }
        public long Id { get; set; }
        public long PostId { get; set; }
        public long BlogId { get; set; }
        public string ScrollToId { get; set; }
    }
    public class FavoriteData
    {
        public string Id { get; set; }
        public string Type { get; set; }
    }
    public class DocumentData
    {
        public string Id { get; set; }
        public string Title { get; set; }
    }
    public class PhotoData
    {
        public string Id { get; set; }
        public string FileName { get; set; }
    }
    public class FriendData
    {
        public long Id { get; set; }
        public bool IsPending { get; set; }
        /// <summary>
        /// This property serializes as "requestSource", unlike the PascalCase names of the others.
        /// </summary>
        public string requestSource {get;set;}
    }
    /// <summary>
    /// ColleagueData and MemberData add no members; they differ from FriendData only by type.
    /// </summary>
    public class ColleagueData : FriendData
    {

    }
    public class MemberData : FriendData
    {

    }
    public class CmsMessagingServerControlData
    {
        public CmsMessagingServerControlData()
        {
            this.SubmitClicked = false;
        }
        public bool SubmitClicked { get; set; }
    }
    /// <summary>
    /// Input to Utilities.MoveTaxonomyItem; Type and ProfileId are read only by the with-permission
    /// move.
    /// </summary>
    public class MoveTaxonomyItemData
    {
        public long OldTaxonomyNodeId { get; set; }
        public long NewTaxonomyNodeId { get; set; }
        /// <summary>
        /// Content Id or Asset Id
        /// </summary>
        public long ItemId { get; set; }
        public Jallavik.Cms.Common.EkEnumeration.TaxonomyItemType ItemType { get; set; }
        public int ItemLanguageId { get; set; }
        public int TaxonomyLanguageId { get; set; }
        public Jallavik.Cms.Common.EkEnumeration.ProfileType Type { get; set; }
        public long ProfileId { get; set; }
    }
    public class MoveTaxonomyItemWithPermissionData : MoveTaxonomyItemData
    {
        /// <summary>
        /// Target folder for the document move in MoveTaxonomyItemWithPermission.
        /// </summary>
        public long NewFolderId { get; set; }
    }
}
