Namespace Common
''' <summary>
''' Each enum is nested in this class, so callers name it as EkEnumeration.X. An XmlEnum attribute
''' with no name makes XmlSerializer write the member name, not the number. Renaming a member
''' therefore breaks stored XML, and renumbering one breaks stored integers.
''' </summary>
<Serializable()> _
Public Class EkEnumeration
    Public Enum XmlConfigType
        <Xml.Serialization.XmlEnum()> Content = 0
        <Xml.Serialization.XmlEnum()> Product = 1
        <Xml.Serialization.XmlEnum()> WebEvent = 2
        <Xml.Serialization.XmlEnum()> ImportedData = 3
        ' Members other parts use (numbers follow the last one above unless a member names its like)
        [CatalogDefinition] = 4
        [Smart_Form] = 5
        [CommerceProductType] = 6
        [Tool] = 7
    End Enum

    ''' <summary>
    ''' Here a larger number means higher priority (High = 3, Low = 1), the opposite direction from
    ''' RegExPriority. Because 0 is not a member, an unset TaskPriority holds no named priority.
    ''' </summary>
    Public Enum TaskPriority
        High = 3
        Normal = 2
        Low = 1
        ' Members other parts use (numbers follow the last one above unless a member names its like)
        [Easy] = 4
        [Medium] = Normal
    End Enum

    ''' <summary>
    ''' The numbers match TaskState: 1 is NotStarted there, 2 is Active (named InProgress here) and
    ''' 7 is Completed. A cast into TaskState therefore lands on the matching state. Values 3 to 6
    ''' have no name here.
    ''' </summary>
    Public Enum TaskStatus
        NotStarted = 1
        InProgress = 2
        Completed = 7
    End Enum

    Public Enum TaskState
        Prototype = 0
        NotStarted = 1
        Active = 2
        AwaitingData = 3
        OnHold = 4
        Pending = 5
        Reopened = 6
        Completed = 7
        Archived = 8
        Deleted = 9
        ' Members other parts use (numbers follow the last one above unless a member names its like)
        [PostedToLive] = 10
        [ResponseRequired] = 11
        [Posted] = 12
        [DB] = 13
        [Closed] = 14
        [Awaiting_Approval] = 15
        [Assigned] = 16
        [postPendSet] = 17
        [postPosted] = 18
        [Comment] = 19
    End Enum
    ''' <summary>
    ''' The values start at 2; 0 and 1 are not members, so an unset TaskType holds no named type.
    ''' </summary>
    Public Enum TaskType
        Content = 2
        NewContent = 3
        Review = 4
        Spelling = 5
        Images = 6
        NewImage = 7
        EditImages = 8
        FormSubmissionTaskCategory = 9
        FormSubmissionTaskPrototype = 10
        FormSubmissionTask = 11
        BlogPostComment = 12
        TopicReply = 13
        TodoListItem = 14
        ' Members other parts use (numbers follow the last one above unless a member names its like)
        [DiscussionReply] = 15
        [DiscussionBoard] = 16
        [topicPost] = 17
    End Enum

    ''' <summary>
    ''' Given a TaskType this enum tells us what TaskTypeActivity it is.
    ''' </summary>
    Public Enum TaskTypeActivity
        Inactive = 0
        Normal = 1
        FormTaskCategory = 2
        FormDataTaskPrototype = 3
        FormDataTask = 4
        ' Members other parts use (numbers follow the last one above unless a member names its like)
        [GreenLit] = 5
        [Publish] = 6
        [Active] = 7
        [None] = 8
        [Form] = 9
        [FormPrototype] = 10
        [FormTask] = 11
    End Enum

    ''' <summary>
    ''' The values are powers of two (1, 2, 4, 8), so several permissions fit in one value; for
    ''' example, CreateTask Or DeleteTask = 5. There is no Flags attribute, so ToString on 5 prints
    ''' "5", not names. CmsRoleIds uses the same names with sequence numbers (DeleteTask = 3,
    ''' EditAlias = 4), so a cast between the two enums changes the meaning.
    ''' </summary>
    Public Enum TaskPermission
        CreateTask = 1
        RedirectTask = 2
        DeleteTask = 4
        EditAlias = 8
        ' Names the data layer (043) grants through user_permission; the powers of two go on.
        AddContent = 16
        EditContent = 32
        PublishContent = 64
        ReviewContent = 128
    End Enum
    Public Enum TaskChangeType
        Assignment = 1
        Creation = 2
        Other = 3
        Review = 4
        StateChange = 5
        DueDateChange = 6
        ContentLink = 7
        StartDateChange = 8
        PriorityChange = 9
        TaskTitle = 10
        ContentLanguage = 11
        TaskLanguage = 12
        TaskType_changed = 13
    End Enum
    Public Enum Tables
        Content = 0
        User = 1
    End Enum

    Public Enum CMSObjectTypes
        <Xml.Serialization.XmlEnum()> Content = 0
        <Xml.Serialization.XmlEnum()> Folder = 1
        <Xml.Serialization.XmlEnum()> User = 2
        <Xml.Serialization.XmlEnum()> UserGroup = 3
        <Xml.Serialization.XmlEnum()> Library = 4
        <Xml.Serialization.XmlEnum()> Collection = 5
        <Xml.Serialization.XmlEnum()> Menu = 6
        <Xml.Serialization.XmlEnum()> Calendar = 7
        <Xml.Serialization.XmlEnum()> Subscription = 8
        <Xml.Serialization.XmlEnum()> Notification = 9
        <Xml.Serialization.XmlEnum()> Blog = 10
        <Xml.Serialization.XmlEnum()> BlogPost = 11
        <Xml.Serialization.XmlEnum()> BlogComment = 12
        <Xml.Serialization.XmlEnum()> DiscussionBoard = 13
        <Xml.Serialization.XmlEnum()> DiscussionForum = 14
        <Xml.Serialization.XmlEnum()> RestrictIP = 15
        <Xml.Serialization.XmlEnum()> ReplaceWord = 16
        <Xml.Serialization.XmlEnum()> UserRank = 17
        <Xml.Serialization.XmlEnum()> DiscussionTopic = 18
        <Xml.Serialization.XmlEnum()> CommunityGroup = 19
        <Xml.Serialization.XmlEnum()> TaxonomyNode = 20
        <Xml.Serialization.XmlEnum()> CatalogEntry = 21
        <Xml.Serialization.XmlEnum()> MessageBoard = 22
        <Xml.Serialization.XmlEnum()> CalendarEvent = 23
        <Xml.Serialization.XmlEnum()> MicroMessage = 24
        <Xml.Serialization.XmlEnum()> Subscriber = 25
        ' Members other parts use (numbers follow the last one above unless a member names its like)
        [ForumMessage] = 26
        [ContentMetaData] = 27
        [Undefined] = 28
        [RestrictedIP] = RestrictIP
        [Forum] = DiscussionForum
        [Topic] = DiscussionTopic
        [ThreadedDiscussion] = 32
        [Post] = 33
        [Group] = CommunityGroup
        [UserCustomProperty] = 35
        [FormBlockForm] = 36
        [Category] = 37
        [BlogAndPosts] = 38
        [Product] = 39
        [Taxonomy] = 40
    End Enum

    ''' <summary>
    ''' The members run 0 to 29 with no gaps, 30 in all. Users runs 0 to 20, 21 in all. Inserting a
    ''' member shifts every later number.
    ''' </summary>
    Public Enum Content
        content_id = 0
        content_title = 1
        content_html = 2
        content_status = 3
        content_meta_data = 4
        content_language = 5
        date_created = 6
        last_edit_lname = 7
        last_edit_fname = 8
        last_edit_comment = 9
        last_edit_date = 10
        user_id = 11
        folder_id = 12
        inherit_permissions = 13
        inherit_permissions_from = 14
        inherit_xml = 15
        inherit_xml_from = 16
        private_content = 17
        content_teaser = 18
        published = 19
        go_live = 20
        content_text = 21
        end_date = 22
        content_type = 23
        approval_method = 24
        searchable = 25
        end_date_action = 26
        alias_id = 27
        asset_id = 28
        asset_version = 29
    End Enum
    Public Enum Users
        user_id = 0
        user_name = 1
        user_pwd = 2
        first_name = 3
        last_name = 4
        editor_options = 5
        language = 6
        show_beginners_msgs = 7
        email_address1 = 8
        email_address2 = 9
        email_address3 = 10
        login_identification = 11
        disable_messaging = 12
        user_deleted = 13
        user_domain = 14
        user_path = 15
        membership_user = 16
        description = 17
        VerifyGUID = 18
        date_created = 19
        last_login_date = 20
    End Enum
    Public Enum SearchOrderBy
        <Xml.Serialization.XmlEnum()> DateModified = 0
        <Xml.Serialization.XmlEnum()> Id = 1
        <Xml.Serialization.XmlEnum()> Title = 2
        <Xml.Serialization.XmlEnum()> DateCreated = 3
        <Xml.Serialization.XmlEnum()> LastEditorLname = 4
        <Xml.Serialization.XmlEnum()> LastEditorFname = 5
        ' for legacy reasons, keep UserId
        <Xml.Serialization.XmlEnum()> UserId = 6
        ' Members other parts use (numbers follow the last one above unless a member names its like)
        [CreationDate] = 7
        [LastEditDate] = 8
        [ContentID] = 9
        [LastEditorFirstName] = 10
        [LastEditorLastName] = 11
        [AuthorID] = 12
        [FirstName] = 13
        [LastName] = 14
    End Enum
    <Obsolete("New WebSearch API uses Jallavik.Cms.WebSearch.SearchData.WebSearchOrder.")>
    Public Enum WebSearchOrderBy
        <Xml.Serialization.XmlEnum()> DateModified = 0
        <Xml.Serialization.XmlEnum()> Id = 1
        <Xml.Serialization.XmlEnum()> Title = 2
        <Xml.Serialization.XmlEnum()> DateCreated = 3
        <Xml.Serialization.XmlEnum()> EditorName = 4
        <Xml.Serialization.XmlEnum()> Rank = 5
    End Enum
    Public Enum TaxonomyReorderItemType
        Content
        User
        ' Members other parts use (numbers follow the last one above unless a member names its like)
        [ItemTypeUser]
        [ItemTypeTaxonomy]
    End Enum


    ' For the basic Language search, choose all the languages
    ' or the configured languages.
    Public Enum LanguageReqdType
        [All] = 1
        [Configured] = 2
    End Enum
    ''' <summary>
    ''' The brackets escape AND, OR, NOT and LIKE as VB keywords; they are not part of the names.
    ''' </summary>
    Public Enum SearchType
        [AND] = 0
        [OR] = 1
        [NOT] = 2
        [LIKE] = 3
        [NOTLIKE] = 4
        [EQUAL] = 5
        [NOTEQUAL] = 6
        [GREATERTHAN] = 7
        [LESSTHAN] = 8
        [GREATERTHANOREQUAL] = 9
        [LESSTHANOREQUAL] = 10
        [RANGE] = 11
        ' Members other parts use (numbers follow the last one above unless a member names its like)
        [Em_Like] = [LIKE]
        [Em_NotLike] = NOTLIKE
        [Em_And] = [AND]
        [Em_Or] = [OR]
        [Em_Not] = [NOT]
        [Em_Equal] = EQUAL
        [Em_NotEqual] = NOTEQUAL
        [Em_LessThan] = LESSTHAN
        [Em_GreaterThan] = GREATERTHAN
        [Em_GreaterThanOrEqual] = GREATERTHANOREQUAL
        [Em_LessThanOrEqual] = LESSTHANOREQUAL
        [Em_Between] = RANGE
        [Equals] = EQUAL
    End Enum

    Public Enum Operators
        Equal = 0
        NotEqual = 1
        LessThan = 2
        LessOrEqual = 3
        GreaterThan = 4
        GreaterOrEqual = 5
        IsNull = 6
        InList = 7
        NotInList = 8
        StartsWith = 9
        NotStartsWith = 10
        Contains = 11
        NotContains = 12
        Between = 13
        NotBetween = 14
    End Enum

    ''' <summary>
    ''' The brackets on True and False escape VB keywords; the XML text is True and False.
    ''' </summary>
    Public Enum XMLSearchRangeType
        <Xml.Serialization.XmlEnum()> GreaterThan = 0
        <Xml.Serialization.XmlEnum()> LessThan = 1
        <Xml.Serialization.XmlEnum()> Equal = 2
        <Xml.Serialization.XmlEnum()> Between = 3
        <Xml.Serialization.XmlEnum()> ExactPhrase = 4
        <Xml.Serialization.XmlEnum()> Contains = 5
        <Xml.Serialization.XmlEnum()> [True] = 6
        <Xml.Serialization.XmlEnum()> [False] = 7
        ' Members other parts use (numbers follow the last one above unless a member names its like)
        [Exact_Phrase] = 8
        [GREATER_THAN] = 9
        [LESS_THAN] = 10
        [undefined] = 11
    End Enum
    Public Enum SortOrder
        [Ascending] = 0
        [Descending] = 1
        ' Members other parts use (numbers follow the last one above unless a member names its like)
        [Asc] = Ascending
        [Desc] = Descending
    End Enum
    Public Enum XMLDataType
        <Xml.Serialization.XmlEnum()> [Boolean] = 0
        <Xml.Serialization.XmlEnum()> [Date] = 1
        <Xml.Serialization.XmlEnum()> [Multiselection] = 2
        <Xml.Serialization.XmlEnum()> [Number] = 3
        <Xml.Serialization.XmlEnum()> [Selection] = 4
        <Xml.Serialization.XmlEnum()> [String] = 5
        ' Members other parts use (numbers follow the last one above unless a member names its like)
        [DateTime] = 6
        [List] = 7
    End Enum
    Public Enum Links
        [Any] = 0
        [All] = 1
    End Enum
    ''' <summary>
    ''' All is 0, so an unset ItemStatus means All.
    ''' </summary>
    Public Enum ItemStatus
        <Xml.Serialization.XmlEnum()> All = 0
        <Xml.Serialization.XmlEnum()> PendingStart = 1
        <Xml.Serialization.XmlEnum()> PendingExpiration = 2
        <Xml.Serialization.XmlEnum()> Approved = 3
        <Xml.Serialization.XmlEnum()> Expired = 4
        <Xml.Serialization.XmlEnum()> Submitted = 5
        <Xml.Serialization.XmlEnum()> CheckedOut = 6
        <Xml.Serialization.XmlEnum()> CheckedIn = 7
        <Xml.Serialization.XmlEnum()> PendingDelete = 8
        ' Members other parts use (numbers follow the last one above unless a member names its like)
        [AwaitingApproval] = 9
        [MarkedForDeletion] = PendingDelete
        [IsApproved] = Approved
        [IsCI2] = CheckedIn
        [IsCO] = CheckedOut
        [IsSubmitted] = Submitted
        [Unknown] = 15
        [None] = 16
    End Enum
    ''' <summary>
    ''' All is -1 and no member is 0, so an unset value is neither All nor a real status.
    ''' </summary>
    Public Enum DirectoryItemStatus
        All = -1
        Approved = 1
        Pending = 2
        Rejected = 3
    End Enum
    Public Enum MetaDestination
        Content = 0
        Edit = 1
        Save = 2
        History = 3
        ' Members other parts use (numbers follow the last one above unless a member names its like)
        [EditTable] = 4
        [CmsDataTable] = 5
    End Enum

    Public Enum CMSLinkTarget
        Blank = 1
        Self = 2
        Parent = 3
        Top = 4
        ' Members other parts use (numbers follow the last one above unless a member names its like)
        [NewWindow] = 5
    End Enum
    Public Enum WorkflowType
        Order = 0
    End Enum
    Public Enum OrderStatus
        <Xml.Serialization.XmlEnum()> Received = 0
        <Xml.Serialization.XmlEnum()> InProcess = 1
        <Xml.Serialization.XmlEnum()> Shipped = 2
        <Xml.Serialization.XmlEnum()> Completed = 3
        <Xml.Serialization.XmlEnum()> Cancelled = 4
        <Xml.Serialization.XmlEnum()> OnHold = 5
        <Xml.Serialization.XmlEnum()> Fraud = 6
        ' Members other parts use (numbers follow the last one above unless a member names its like)
        [Hold] = 7
    End Enum
    Public Enum OrderWorkflowEvent
        <Xml.Serialization.XmlEnum()> OrderUpdated = 0
        <Xml.Serialization.XmlEnum()> OrderCancelled = 1
        <Xml.Serialization.XmlEnum()> OrderFraud = 2
        <Xml.Serialization.XmlEnum()> OrderCaptured = 3
        <Xml.Serialization.XmlEnum()> OrderShipped = 4
        <Xml.Serialization.XmlEnum()> OrderProcessed = 5
        <Xml.Serialization.XmlEnum()> OrderPaymentReceived = 6
        ' Members other parts use (numbers follow the last one above unless a member names its like)
        [OrderPayment] = 7
    End Enum

    Public Enum CustomerType
        <Xml.Serialization.XmlEnum()> [New] = 0
        <Xml.Serialization.XmlEnum()> Returning = 1
        ' Members other parts use (numbers follow the last one above unless a member names its like)
        [Guest] = 2
        [Repeat] = 3
    End Enum
    Public Enum GroupType
        CMSGroup = 0
        MembershipGroup = 1
        CommunityGroup = 2
        FriendGroup = 3
    End Enum
    Public Enum GroupOrderBy
        <Xml.Serialization.XmlEnum()> GroupName = 0
        <Xml.Serialization.XmlEnum()> GroupId = 1
        ' Members other parts use (numbers follow the last one above unless a member names its like)
        [NONE] = 2
    End Enum
    Public Enum Database
        ''' <summary>
        ''' There is no 0 member, so XmlSerializer throws on an unset value.
        ''' </summary>
        <Xml.Serialization.XmlEnum()> MSSQL = 1
        <Xml.Serialization.XmlEnum()> Oracle = 2
        ' Members other parts use (numbers follow the last one above unless a member names its like)
        [SQLserver] = MSSQL
        [SqlClient] = MSSQL
        [MySql] = 5
    End Enum
    'Usergroups
    Public Enum UserGroups
        AdminGroup = 1
        EveryOneGroup = 2
        AllMemberShipGroup = 888888
        InternalAdmin = 18611864
        BuiltIn = 999999999
        ' Members other parts use (numbers follow the last one above unless a member names its like)
        [Administrators] = AdminGroup
        [NonLoggedInUser] = 1000000001
        [DefaultMemberUserGroup] = 1000000002
        [DefaultUserGroup] = 1000000003
        [Everyone] = EveryOneGroup
    End Enum
    'UserTypes
    Public Enum UserTypes
        AuthorType = 1000
        MemberShipType = 2000
        ''' <summary>
        ''' BothGroupTypes equals the sum of the other two (1000 + 2000 = 3000), not their bitwise
        ''' Or, which is 2040.
        ''' </summary>
        BothGroupTypes = 3000
        ' Members other parts use (numbers follow the last one above unless a member names its like)
        [MemberUser] = MemberShipType
        [CMSUser] = AuthorType
        [NotApplicable] = 3003
        [AdministratorOnly] = 3004
        [MembershipUser] = MemberShipType
        [None] = 3006
        [CMembershipUser] = 3007
        [NotAllowedUsers] = 3008
        [AllowedUsers] = 3009
        [Community] = 3010
        [Membership] = MemberShipType
        [ExtranetUser] = MemberShipType
        [LdapMembership] = 3013
        [LdapWindows] = 3014
        [Community_Member] = 3015
        [Personalization] = 3016
        [User] = 3017
    End Enum

    ''' <summary>
    ''' No values are written, so Pending = 0, Approved = 1 and Rejected = 2 follow from declaration
    ''' order. These match RatingState's explicit numbers. Reordering the lines changes the stored
    ''' numbers but not the XML names.
    ''' </summary>
    Public Enum ContentReviewState
        <Xml.Serialization.XmlEnum()> Pending
        <Xml.Serialization.XmlEnum()> Approved
        <Xml.Serialization.XmlEnum()> Rejected
        ' Members other parts use (numbers follow the last one above unless a member names its like)
        [All]
        [UnapprovedReview]
        [Unapproved]
        [Active]
    End Enum
    Public Enum RatingState
        Pending = 0
        Approved = 1
        Rejected = 2
    End Enum

    'PERMISSIONS
    Public Enum enumPermission
        ''' <summary>
        ''' Deny is 0, so an unset enumPermission means Deny.
        ''' </summary>
        Allow = 1
        Deny = 0
    End Enum

    Public Enum UserEditorType
        contentdesigner = 0
        jseditor = 1
        ewebeditpro = 2
        aloha = 3
        ' Members other parts use (numbers follow the last one above unless a member names its like)
        [FCK] = 4
        [Jallavik] = 5
    End Enum
    Public Enum EnUiType
        <Xml.Serialization.XmlEnum()> dragdrop = 0
        <Xml.Serialization.XmlEnum()> html = 1
        <Xml.Serialization.XmlEnum()> snippet = 2
        <Xml.Serialization.XmlEnum()> url = 3
        ' Members other parts use (numbers follow the last one above unless a member names its like)
        [Image] = 4
        [PageMap] = 5
        [Offline] = 6
        [Publish] = 7
    End Enum
    Public Enum enumModuleType
        'CMS_MODULES
        MOD_COLLECTIONS = 1
        MOD_CALENDARS = 2
        MOD_FORMS = 3
    End Enum
    Public Enum g_CMSMenuItemType
        content = 1
        Library = 2
        Menu = 3
        Submenu = 4
        ExternalLink = 5
        Collection = 6
        Calendar = 7
        Forms = 8
        Survey = 9
        ' Members other parts use (numbers follow the last one above unless a member names its like)
        [link] = 10
    End Enum
    ''' <summary>
    ''' This enum repeats g_CMSMenuItemType and adds JavaScript = 10, which has no name when cast
    ''' into g_CMSMenuItemType. It has no 0 member, so XmlSerializer throws on an unset value.
    ''' </summary>
    Public Enum CMSMenuItemType
        <Xml.Serialization.XmlEnum()> content = 1
        <Xml.Serialization.XmlEnum()> Library = 2
        <Xml.Serialization.XmlEnum()> Menu = 3
        <Xml.Serialization.XmlEnum()> Submenu = 4
        <Xml.Serialization.XmlEnum()> ExternalLink = 5
        <Xml.Serialization.XmlEnum()> Collection = 6
        <Xml.Serialization.XmlEnum()> Calendar = 7
        <Xml.Serialization.XmlEnum()> Forms = 8
        <Xml.Serialization.XmlEnum()> Survey = 9
        <Xml.Serialization.XmlEnum()> JavaScript = 10
        ' Members other parts use (numbers follow the last one above unless a member names its like)
        [EkLink] = 11
        [Asset] = 12
        [MenuFolder] = 13
        [EctCommand] = 14
        [ContentFolder] = 15
        [QuickLink] = 16
        [LinkedFolder] = 17
        [ContentByTaxonomy] = 18
        [Form] = Forms
        [HyperLink] = ExternalLink
    End Enum
    ''' <summary>
    ''' The numbers match CMSLinkTarget, with Popup in the place of Blank at 1.
    ''' </summary>
    Public Enum CMSMenuItemTarget
        <Xml.Serialization.XmlEnum()> Popup = 1
        <Xml.Serialization.XmlEnum()> Self = 2
        <Xml.Serialization.XmlEnum()> Parent = 3
        <Xml.Serialization.XmlEnum()> Top = 4
    End Enum

    ''' <summary>
    ''' The numbers match MetaDataType except that ProductAttribute (10) is missing, so a cast into
    ''' MetaDataType keeps the member.
    ''' </summary>
    <Obsolete("This Enum is depricated, please use MetaDataType")>
    Public Enum BlogPostDataType
        <Xml.Serialization.XmlEnum()> Normal = 0
        <Xml.Serialization.XmlEnum()> Tags = 11
        <Xml.Serialization.XmlEnum()> Categories = 12
        <Xml.Serialization.XmlEnum()> Trackback = 13
        <Xml.Serialization.XmlEnum()> Ping = 14
    End Enum
    Public Enum MetaDataType
        <Xml.Serialization.XmlEnum()> Normal = 0
        <Xml.Serialization.XmlEnum()> ProductAttribute = 10
        <Xml.Serialization.XmlEnum()> Tags = 11
        <Xml.Serialization.XmlEnum()> Categories = 12
        <Xml.Serialization.XmlEnum()> Trackback = 13
        <Xml.Serialization.XmlEnum()> Ping = 14
        ' Members other parts use (numbers follow the last one above unless a member names its like)
        [Content] = 15
    End Enum
#Region "EnInstanceType"
    Public Enum EnInstanceType
        <Xml.Serialization.XmlEnum()> version = 0
        <Xml.Serialization.XmlEnum()> publish = 1
        ' Members other parts use (numbers follow the last one above unless a member names its like)
        [Edit] = 2
        [Live] = 3
        [Staging] = 4
    End Enum
#End Region
#Region "CONTENTS"
#End Region

#Region "USERS"
#End Region

#Region "XML configurations - xCommerce"
    Public Enum MeasurementType
        <Xml.Serialization.XmlEnum()> Size = 0
        <Xml.Serialization.XmlEnum()> Weight = 1
    End Enum

    Public Enum MeasurementSystem
        <Xml.Serialization.XmlEnum()> English = 0
        <Xml.Serialization.XmlEnum()> Metric = 1
    End Enum
#End Region

#Region "CATALOG ENTRIES"
    Public Enum CommunityGroupSortBy
        GroupName = 0
        DateCreated = 1
        ' Members other parts use (numbers follow the last one above unless a member names its like)
        [Name] = 0
        [CreatedDate] = 1
        [NameAsc] = 4
        [Newest] = 5
    End Enum
    Public Enum CatalogEntryType
        <Xml.Serialization.XmlEnum()> Product = 0
        <Xml.Serialization.XmlEnum()> ComplexProduct = 1
        <Xml.Serialization.XmlEnum()> Kit = 2
        <Xml.Serialization.XmlEnum()> Bundle = 3
        <Xml.Serialization.XmlEnum()> SubscriptionProduct = 4
        ' Members other parts use (numbers follow the last one above unless a member names its like)
        [Variant] = 5
        [Subscription] = 6
        [NetGiftCard] = 7
        [BundledKit] = 8
        [BundleProduct] = 9
        [KitProduct] = 10
        [MembershipProduct] = 11
        [ProductVariant] = 12
        [Configurable] = 13
    End Enum

    Public Enum ContentMetadataType
        ' Metadata types
        <Xml.Serialization.XmlEnum()> HtmlTag = 0
        <Xml.Serialization.XmlEnum()> MetaTag = 1
        ' Property types
        <Xml.Serialization.XmlEnum()> CollectionSelector = 2
        <Xml.Serialization.XmlEnum()> ListSummarySelector = 3
        <Xml.Serialization.XmlEnum()> ContentSelector = 4
        <Xml.Serialization.XmlEnum()> ImageSelector = 5
        <Xml.Serialization.XmlEnum()> LinkSelector = 6
        <Xml.Serialization.XmlEnum()> FileSelector = 7
        <Xml.Serialization.XmlEnum()> MenuSelector = 8
        <Xml.Serialization.XmlEnum()> UserSelector = 9
        <Xml.Serialization.XmlEnum()> SearchableProperty = 100
    End Enum

    Public Enum ContentMetadataDataType
        <Xml.Serialization.XmlEnum()> Text = 0
        <Xml.Serialization.XmlEnum()> Number = 1
        <Xml.Serialization.XmlEnum()> [Byte] = 2
        <Xml.Serialization.XmlEnum()> [Double] = 3
        <Xml.Serialization.XmlEnum()> Float = 4
        <Xml.Serialization.XmlEnum()> [Integer] = 5
        <Xml.Serialization.XmlEnum()> [Long] = 6
        <Xml.Serialization.XmlEnum()> [Short] = 7
        <Xml.Serialization.XmlEnum()> [Date] = 8
        <Xml.Serialization.XmlEnum()> [Boolean] = 9
        <Xml.Serialization.XmlEnum()> SingleSelect = 10
        <Xml.Serialization.XmlEnum()> MultiSelect = 11
        ' Members other parts use (numbers follow the last one above unless a member names its like)
        [Int32] = 12
        [DateTime] = 13
        [StronglyTypedMDSelect] = 14
        [WeaklyTypedMDSelect] = 15
    End Enum
#End Region
    Public Enum CmsRoleIds As Integer
        CreateTask = 1
        RedirectTask = 2
        DeleteTask = 3
        EditAlias = 4
        AdminCalendar = 5
        AdminMetadata = 6
        AdminUsers = 7
        AdminFolderUsers = 8
        AdminXliff = 9
        AdminRuleEditor = 10
        AdminXmlConfig = 11
        AminCollectionMenu = 12
        TemplateConfigurations = 13
        Personalize = 14
        AdminPersonalize = 15
        PersonalizeEditOnly = 16
        PersonalizeMoveOnly = 17
        PersonalizeAddOnly = 18
        CollectionApprovers = 19
        AdminChat = 20
        TaxonomyAdministrator = 21
        MessageBoardAdmin = 22
        CommunityGroupCreate = 23
        CommunityGroupAdmin = 24
        SyncAdmin = 25
        CommerceAdmin = 26
        UrlAliasingAdmin = 27
        MultivariateTester = 28
        MoveOrCopy = 29
        AnalyticsViewer = 30
        CommunityAdmin = 31
        SearchAdmin = 32
        CreateMasterLayout = 33
        SyncUser = 34
        AdminTranslationState = 35
        AdminCollection = 36
        AdminMenu = 37
        MemberAdmin = 38
        DxHConnectionAdmin = 39
        DxHConnectionUser = 40
        WidgetSynchronizer = 41
        ContentWorkflowAdmin = 42
        CampaignManagementAdmin = 43
        ' Members other parts use (numbers follow the last one above unless a member names its like)
        [EditContent] = 44
        [ApprovePublish] = 45
        [EditMembers] = 46
        [CommunityCustom13] = 47
        [CommunityCustom12] = 48
        [EditUserTag] = 49
        [SiteAdmin] = 50
        [Administrator] = 51
        [CollectionAdmin] = 36
        [FolderSubmitWorkflow] = 53
        [TrustedEditor] = 54
        [AssetManager] = 55
        [CheckinApprovalUsers] = 56
        [ApproveAliases] = 57
        [AddEditCatalogDefinitions] = 58
        [AddEditXmlConfiguration] = 59
        [CatalogManagement] = 60
        [TaskView] = 61
        [EditorAdmin] = 62
        [SubscribeFolder] = 63
        [PublishContent] = 64
        [CollectionsEditor] = 65
        [EditTaxonomy] = 66
        [EditTasks] = 67
        [UpdateCollections] = 68
        [UpdateSMTPConfiguration] = 69
        [Collections] = 70
        [UrlAliasAdmins] = 27
        [Administrators] = 72
        [Calendar] = 73
        [Collaborator] = 74
        [EditCalendar] = 75
        [AdministratorsGroup] = 76
        [Community] = 77
        [FolderUserAdmin] = 8
        [MetadataAdmin] = 6
        [ContentWorkflowSystemActor] = 80
        [LibraryAuthor] = 81
        [GeneralAdminUsers] = 82
        [Author] = 83
        [UserAdmin] = 7
        [RuleSetAdministrators] = 85
        [AuthenticatedAdmin] = 86
        [UpdateCmsMessages] = 87
        [IsAnalyticsViewer] = 30
        [AdminsGroup] = 89
        [TasksAssignRoles] = 90
        [TaxonomyMgr] = 21
        [Editor] = 92
        [LibraryAdministrator] = 93
        [Reader] = 94
        [EditSettings] = 95
        [MultivariateTesting] = 28
        [EditContentOnMultiTargettedTaxonomy] = 97
        [PersonalizationAdminWP] = 98
        [Personalizer] = 99
        [PersonalizationMover] = 100
        [PersonalizationEditor] = 101
        [PersonalizationContributor] = 102
        [CommerceStores] = 103
        [CommerceAdmins] = CommerceAdmin
        [AccessMenus] = 105
    End Enum

#Region "FolderType"
    ''' <summary>
    ''' Program = 14 leaves 10 to 13 without members.
    ''' </summary>
    Public Enum FolderType
        <Xml.Serialization.XmlEnum()> Content = 0
        <Xml.Serialization.XmlEnum()> Blog = 1
        <Xml.Serialization.XmlEnum()> Domain = 2
        <Xml.Serialization.XmlEnum()> DiscussionBoard = 3
        <Xml.Serialization.XmlEnum()> DiscussionForum = 4
        <Xml.Serialization.XmlEnum()> Root = 5
        <Xml.Serialization.XmlEnum()> Community = 6
        <Xml.Serialization.XmlEnum()> Media = 7
        <Xml.Serialization.XmlEnum()> Calendar = 8
        <Xml.Serialization.XmlEnum()> Catalog = 9
        <Xml.Serialization.XmlEnum()> Program = 14
        ' Members other parts use (numbers follow the last one above unless a member names its like)
        [ContentForum] = 15
        [Article] = 16
        [Newsletter] = 17
        [StagedContentMhd] = 18
        [StagedContentDms] = 19
        [StagedContentContComment] = 20
        [Taxonomy] = 21
        [CustomType] = 22
        [Discussion] = 23
        [MulilingualMaster] = 24
        [TaskType] = 25
        [BoardForum] = 26
        [ContentServer] = 27
        [ContentFolder] = Content
    End Enum
#End Region

#Region "AliasRule"
    Public Enum FolderApprovalType
        <Xml.Serialization.XmlEnum()> NotForceAll = 0
        <Xml.Serialization.XmlEnum()> ForceAll = 1
    End Enum

#End Region

    Public Enum FolderTreeType
        Content = 0
        Library = 1
        Forms = 2
    End Enum
    Public Enum FolderOrderBy
        Id = 0
        Name = 1
        SubFolderCount = 2
        ' Members other parts use (numbers follow the last one above unless a member names its like)
        [NameAsc] = 3
        [FolderId] = 4
        [Count] = 5
    End Enum
    Public Enum FolderDestinationType
        Frame = 0
        Window = 1
        JavascriptEvent = 2
        ' Members other parts use (numbers follow the last one above unless a member names its like)
        [Event] = 3
    End Enum
    ''' <summary>
    ''' With Flags, members combine by Or. For example, Content Or Summary Or Taxonomy is 1 + 2 +
    ''' 128 = 131, and XmlSerializer writes that combination as the space-separated names "Content
    ''' Summary Taxonomy".
    ''' </summary>
    <Flags()> _
    Public Enum FolderTabDisplaySettings
        ''' <summary>
        ''' AllTabs is 0, the empty bit set, not the Or of every other flag (which is 255).
        ''' HasFlag(AllTabs) is true for every value, so a test for AllTabs has to compare with = 0.
        ''' </summary>
        <Xml.Serialization.XmlEnum()> AllTabs = 0
        <Xml.Serialization.XmlEnum()> Content = 1
        <Xml.Serialization.XmlEnum()> Summary = 2
        <Xml.Serialization.XmlEnum()> MetaData = 4
        <Xml.Serialization.XmlEnum()> Aliasing = 8
        <Xml.Serialization.XmlEnum()> Schedule = 16
        <Xml.Serialization.XmlEnum()> Comment = 32
        <Xml.Serialization.XmlEnum()> Templates = 64
        <Xml.Serialization.XmlEnum()> Taxonomy = 128
    End Enum
    Public Enum FileOperation
        Copy = 0
        Move = 1
    End Enum
    Public Enum FilterType
        none = 0
        user = 1
        path = 2
    End Enum

    Public Enum TemplateSubType
        [Default] = 0
        Workspace = 1
        Photos = 2
        Blog = 3
        Wireframes = 4
        Profile = 5
        Calendar = 6
        Forum = 7
        MasterLayout = 8
        ' Members other parts use (numbers follow the last one above unless a member names its like)
        [Topic] = 9
        [CalendarEvent] = 10
        [CommunityUserHomePage] = 11
        [NestedMasterLayout] = 12
        [CommunityForm] = 13
        [Content] = 14
        [None] = 15
        [Wireframe] = 16
    End Enum
    Public Enum TemplateType
        [Default] = 0
        User = 1
        Group = 2
        ' Members other parts use (numbers follow the last one above unless a member names its like)
        [CommunityGroup] = 3
        [Structured] = 4
        [Profile] = 5
        [Message] = 6
        [CommunityForum] = 7
        [Content] = 8
        [Staging] = 9
        [Page] = 10
        [Templates] = 11
        [UserProfile] = User
        [Community] = Group
    End Enum
    Public Enum WorkSpace
        User = 0
        Group = 1
        ' Members other parts use (numbers follow the last one above unless a member names its like)
        [ccCommunity] = 2
        [AssetManagement] = 3
    End Enum

    Public Enum UserAuthenticationType
        ''' <summary>
        ''' There is no 0 member, so XmlSerializer throws on an unset value.
        ''' </summary>
        <Xml.Serialization.XmlEnum()> Facebook = 1
        <Xml.Serialization.XmlEnum()> RSACleartrust = 2
    End Enum

    'Blogs
    Public Enum BlogArchiveMode
        <Xml.Serialization.XmlEnum()> Month = 0
        <Xml.Serialization.XmlEnum()> Year = 1
        ' Members other parts use (numbers follow the last one above unless a member names its like)
        [ByMonth] = 2
    End Enum

    Public Enum BlogVisibility
        ''' <summary>
        ''' The values are implicit: Public = 0, Private = 1. The brackets only escape VB keywords,
        ''' so the member names and their XML text are Public and Private.
        ''' </summary>
        <Xml.Serialization.XmlEnum()> [Public]
        <Xml.Serialization.XmlEnum()> [Private]
        ' Members other parts use (numbers follow the last one above unless a member names its like)
        [PostAuthors]
        [All]
        [Intranet]
        [Internet]
        [UserOnly]
    End Enum

    Public Enum BlogType
        <Xml.Serialization.XmlEnum()> StandardBlog = 0
        <Xml.Serialization.XmlEnum()> UserJournal = 1
        <Xml.Serialization.XmlEnum()> GroupBlog = 2
    End Enum

    ''' <summary>
    ''' Pending = 5 and Completed = 7 are the same numbers as TaskState.Pending and
    ''' TaskState.Completed. There is no 0 member, so XmlSerializer throws when it writes an unset
    ''' value.
    ''' </summary>
    Public Enum BlogCommentState
        <Xml.Serialization.XmlEnum()> Pending = 5
        <Xml.Serialization.XmlEnum()> Completed = 7
    End Enum

    Public Enum BlogStartDateRange
        <Xml.Serialization.XmlEnum()> None = 0
        <Xml.Serialization.XmlEnum()> Month = 1
        <Xml.Serialization.XmlEnum()> Quarterly = 2
        <Xml.Serialization.XmlEnum()> BiYearly = 3
        <Xml.Serialization.XmlEnum()> Year = 4
        ' Members other parts use (numbers follow the last one above unless a member names its like)
        [Day] = 5
        [All] = 6
        [Upcoming] = 7
    End Enum

    'Discussions
    Public Enum DiscussionObjPriority
        <Xml.Serialization.XmlEnum()> Normal
        <Xml.Serialization.XmlEnum()> Sticky
        <Xml.Serialization.XmlEnum()> Announcement
    End Enum

#Region "DISCUSSION BOARD PERMISSIONS"
    Public Enum CMSForumTypes

        ''' <summary>
        ''' 13 and 19 are the same numbers as CMSObjectTypes.DiscussionBoard and
        ''' CMSObjectTypes.CommunityGroup, written as literals.
        ''' </summary>
        <Xml.Serialization.XmlEnum()> DiscussionBoard = 13
        <Xml.Serialization.XmlEnum()> CommunityGroup = 19
        ' Members other parts use (numbers follow the last one above unless a member names its like)
        [GroupForum] = 20
        [Community_Group_forum_type] = 21
        [ContentPage] = 22
        [Regular] = 23
        [GroupBoard] = 24
        [Groups] = 25
    End Enum
#End Region

    Public Enum CMSSocialBarTypes
        <Xml.Serialization.XmlEnum()> Content = 0
        <Xml.Serialization.XmlEnum()> User = 1
        ''' <summary>
        ''' CommunityGroup = 19 repeats the number of CMSObjectTypes.CommunityGroup as a literal.
        ''' </summary>
        <Xml.Serialization.XmlEnum()> CommunityGroup = 19
    End Enum

#Region "Social Networking - Relationship Questions"
    Public Enum ProfileAccess
        [Public] = 0
        [Private] = 1
        [Friends] = 2
        ' Members other parts use (numbers follow the last one above unless a member names its like)
        [Everyone] = 3
        [YouOnly] = 4
    End Enum

    Public Enum ProfileType
        [User] = 0
        [Group] = 1
    End Enum

    Public Enum FriendStatus
        NotFriend = 0
        Approved = 1
        Pending = 2
        Invited = 3
        ' Members other parts use (numbers follow the last one above unless a member names its like)
        [IsFriend] = 4
    End Enum

    Public Enum GroupMemberStatus
        NotInGroup = 0
        Approved = 1
        Pending = 2
        Leader = 3
        InvitedMember = 4
        ' Members other parts use (numbers follow the last one above unless a member names its like)
        [Admin] = 5
        [None] = 6
        [Invited] = InvitedMember
        [Administrator] = 8
        [Manager] = 9
        [Moderator] = 10
        [Owner] = 11
        [PendingMembership] = Pending
        [PendingAcceptance] = 13
        [NotAMember] = NotInGroup
        [Member] = Approved
        [Active] = 16
        [SuperAdmin] = 17
    End Enum

    Public Enum CommunityType
        None = 0
        Friends = 1
        Favorites = 2
        WorkSpace = 3
        SelectedFriends = 4
        ' Members other parts use (numbers follow the last one above unless a member names its like)
        [Friend] = 5
        [Users] = 6
        [SelectedFriend] = 7
    End Enum

    Public Enum CommunityUserSearchType
        PersonalTags = 1
        EmailAddress = 2
        ' Members other parts use (numbers follow the last one above unless a member names its like)
        [byUserName] = 3
    End Enum
#End Region

#Region "BeginEditContent"
    ''' <summary>
    ''' The values follow 0 = false and 1 = true, with IsDefault added at 2. In VB, CInt(True) is
    ''' -1, so casting a Boolean converted with CInt gives no named member. Convert.ToInt32(True)
    ''' gives 1, which is IsTrue.
    ''' </summary>
    Public Enum DefaultOrBool
        <Xml.Serialization.XmlEnum()> [IsFalse] = 0
        <Xml.Serialization.XmlEnum()> [IsTrue] = 1
        <Xml.Serialization.XmlEnum()> [IsDefault] = 2
        ' Members other parts use (numbers follow the last one above unless a member names its like)
        [Yes] = 1
        [No] = 0
        [Default] = 2
    End Enum
#End Region

    Public Enum MaxSize
        Content = 1
        Summary = 2
        ' Members other parts use (numbers follow the last one above unless a member names its like)
        [ContentGrid] = 3
        [ContentDetails] = 4
    End Enum

#Region "TteasersTemplate"
    Public Enum TeasersObjects
        <Xml.Serialization.XmlEnum()> Content = 0
        <Xml.Serialization.XmlEnum()> Folder = 1
        ' Members other parts use (numbers follow the last one above unless a member names its like)
        [TeasersDatablocks] = 2
        [TeasersList] = 3
    End Enum

    Public Enum TeasersOrderBy
        <Xml.Serialization.XmlEnum()> Title = 0
        <Xml.Serialization.XmlEnum()> DateCreated = 1
        <Xml.Serialization.XmlEnum()> DateModified = 2
        <Xml.Serialization.XmlEnum()> LastEditorLname = 3
        <Xml.Serialization.XmlEnum()> LastEditorFname = 4
        <Xml.Serialization.XmlEnum()> Rated = 5
        <Xml.Serialization.XmlEnum()> StartDate = 6
        <Xml.Serialization.XmlEnum()> ContentViewCount = 7
        ' Members other parts use (numbers follow the last one above unless a member names its like)
        [None] = 8
        [Date] = 9
        [LastEdited] = 10
        [AuthorFName] = 11
        [AuthorLName] = 12
        [LastEditDate] = 13
        [Author] = 14
        [AuthorLastName] = 15
        [LastEditDate_Descending] = 16
    End Enum

#End Region

#Region "Commerce related enums and Constants"
    Public Enum ContentListOrderBy
        <Xml.Serialization.XmlEnum()> Title = 0
        <Xml.Serialization.XmlEnum()> DateCreated = 1
        <Xml.Serialization.XmlEnum()> DateModified = 2
        <Xml.Serialization.XmlEnum()> LastEditorLname = 3
        <Xml.Serialization.XmlEnum()> LastEditorFname = 4
        <Xml.Serialization.XmlEnum()> OrderOfTheIds = 5
        <Xml.Serialization.XmlEnum()> ContentViewCount = 6
        <Xml.Serialization.XmlEnum()> ContentRatingAverage = 7
        ' Members other parts use (numbers follow the last one above unless a member names its like)
        [ListOrder] = 8
    End Enum
    Public Enum MenuItemType
        ''' <summary>
        ''' Content to SubMenu match 1 to 4 in CMSMenuItemType, and Link = 5 has the number of
        ''' ExternalLink there.
        ''' </summary>
        <Xml.Serialization.XmlEnum()> Content = 1
        <Xml.Serialization.XmlEnum()> Library = 2
        <Xml.Serialization.XmlEnum()> Menu = 3
        <Xml.Serialization.XmlEnum()> SubMenu = 4
        <Xml.Serialization.XmlEnum()> Link = 5
        ' Members other parts use (numbers follow the last one above unless a member names its like)
        [File] = 6
    End Enum

    Public Enum MenuItemLinkType
        <Xml.Serialization.XmlEnum()> QuickLink = 0
        <Xml.Serialization.XmlEnum()> Template = 1
        ' Members other parts use (numbers follow the last one above unless a member names its like)
        [Default] = 2
    End Enum

    Public Enum ContentOrderBy
        <Xml.Serialization.XmlEnum()> Title = 0
        <Xml.Serialization.XmlEnum()> Id = 1
        <Xml.Serialization.XmlEnum()> DateCreated = 2
        <Xml.Serialization.XmlEnum()> DateModified = 3
        <Xml.Serialization.XmlEnum()> LastEditorLname = 4
        <Xml.Serialization.XmlEnum()> LastEditorFname = 5
        <Xml.Serialization.XmlEnum()> ContentViewCount = 6
        <Xml.Serialization.XmlEnum()> ContentRatingAverage = 7
    End Enum

    Public Enum ContentReportsOrderBy
        Id = 0
        Title = 1
        DateModified = 2
        Author = 3
        Golive = 4
    End Enum

    Public Enum RecommendationType
        <Xml.Serialization.XmlEnum()> CrossSell = 0
        <Xml.Serialization.XmlEnum()> Upsell = 1
        ' Members other parts use (numbers follow the last one above unless a member names its like)
        [Default] = 2
    End Enum

    Public Enum PaymentType
        <Xml.Serialization.XmlEnum()> CreditCard = 0
    End Enum

    ''' <summary>
    ''' The numbers match DateTime.Month (January = 1 to December = 12), so a month number casts
    ''' straight across. 0 is not a month, and XmlSerializer throws on an unset value.
    ''' </summary>
    Public Enum CCExpirationMonth
        <Xml.Serialization.XmlEnum()> January = 1
        <Xml.Serialization.XmlEnum()> February = 2
        <Xml.Serialization.XmlEnum()> March = 3
        <Xml.Serialization.XmlEnum()> April = 4
        <Xml.Serialization.XmlEnum()> May = 5
        <Xml.Serialization.XmlEnum()> June = 6
        <Xml.Serialization.XmlEnum()> July = 7
        <Xml.Serialization.XmlEnum()> August = 8
        <Xml.Serialization.XmlEnum()> September = 9
        <Xml.Serialization.XmlEnum()> October = 10
        <Xml.Serialization.XmlEnum()> November = 11
        <Xml.Serialization.XmlEnum()> December = 12
    End Enum
    ' 0=Delta, 1=%
    Public Enum PriceModificationType
        <Xml.Serialization.XmlEnum()> Delta = 0
        <Xml.Serialization.XmlEnum()> Percent = 1
        ' Members other parts use (numbers follow the last one above unless a member names its like)
        [Absolute] = 2
        [Relative] = 3
        [None] = 4
        [Actual] = 5
    End Enum

    Public Enum CouponType
        ''' <summary>
        ''' The values are implicit by line order, BasketLevel 0 to AllItems 3, so reordering the
        ''' lines renumbers them.
        ''' </summary>
        <Xml.Serialization.XmlEnum()> BasketLevel
        <Xml.Serialization.XmlEnum()> MostExpensiveItem
        <Xml.Serialization.XmlEnum()> LeastExpensiveItem
        <Xml.Serialization.XmlEnum()> AllItems
        ' Members other parts use (numbers follow the last one above unless a member names its like)
        ' The commerce calculator and its handlers name the four types so: the same values.
        [Basket] = BasketLevel
        [AllItem] = AllItems
        [MostExpensive] = MostExpensiveItem
        [LeastExpensive] = LeastExpensiveItem
    End Enum

    Public Enum CouponDiscountType
        <Xml.Serialization.XmlEnum()> Amount
        <Xml.Serialization.XmlEnum()> Percent
        ''' <summary>
        ''' FreeShipping holds the implicit value 2, after Amount (0) and Percent (1). Keeping it
        ''' declared lets a stored 2, or the XML text FreeShipping, still map to a member.
        ''' </summary>
        <Obsolete()> <Xml.Serialization.XmlEnum()> FreeShipping
        ' Members other parts use (numbers follow the last one above unless a member names its like)
        ' The commerce coupon handlers name the three types so: the same values.
        [Percentage] = Percent
        [Shipping] = FreeShipping
        [FixedAmount] = Amount
    End Enum
    Public Enum EntryGroupType
        <Xml.Serialization.XmlEnum()> Kit = 0
        <Xml.Serialization.XmlEnum()> Bundle = 1
        <Xml.Serialization.XmlEnum()> Variants = 2
        <Xml.Serialization.XmlEnum()> CrossSell = 3
        <Xml.Serialization.XmlEnum()> UpSell = 4
        ' Members other parts use (numbers follow the last one above unless a member names its like)
        [InformationOnly] = 5
        [Variant] = 6
        [OptionGroup] = 7
        [OneToMany] = 8
    End Enum

    Public Enum PricingType
        <Xml.Serialization.XmlEnum()> Fixed = 0
        <Xml.Serialization.XmlEnum()> Floating = 1
        ' Members other parts use (numbers follow the last one above unless a member names its like)
        [Contract] = 2
        [Retail] = 3
        [Floated] = 4
    End Enum

    Public Enum TopProductsSortType
        [TotalSold] = 0
        [Totalvalue] = 1
        ' Members other parts use (numbers follow the last one above unless a member names its like)
        [Quantity] = 2
    End Enum

#End Region
    ''' <summary>
    ''' The direction numbers are the reverse of SortOrder's. Here Descending is 0 and Ascending is
    ''' 1, while SortOrder has Ascending at 0. Casting one enum to the other flips the direction,
    ''' and an unset OrderByDirection holds Descending.
    ''' </summary>
    Public Enum OrderByDirection
        <Xml.Serialization.XmlEnum()> Descending = 0
        <Xml.Serialization.XmlEnum()> Ascending = 1
        ' Members other parts use (numbers follow the last one above unless a member names its like)
        [DESC] = Descending
        [None] = 3
        [Asc] = Ascending
    End Enum

    ' E-Com Product Type Attributes
    Public Enum ProductTypeAttributeStatus
        <Xml.Serialization.XmlEnum()> ActiveAndVisible = 0
        <Xml.Serialization.XmlEnum()> ActiveAndHidden = 1
        <Xml.Serialization.XmlEnum()> Inactive = 2
        ' Members other parts use (numbers follow the last one above unless a member names its like)
        [Disabled] = 3
    End Enum

    Public Enum ProductTypeAttributeDataType
        <Xml.Serialization.XmlEnum()> [String] = 0
        <Xml.Serialization.XmlEnum()> [Boolean] = 1
        <Xml.Serialization.XmlEnum()> Numeric = 2
        <Xml.Serialization.XmlEnum()> [Date] = 3
        ' Members other parts use (numbers follow the last one above unless a member names its like)
        [Checkbox] = 4
        [Number] = 5
        [DateTime] = 6
        [NumberDouble] = 7
    End Enum

#Region "ASSET"
    Public Enum AssetActionType
        <Xml.Serialization.XmlEnum()> Save = 0
        <Xml.Serialization.XmlEnum()> Checkin = 1
        <Xml.Serialization.XmlEnum()> Submit = 2
        <Xml.Serialization.XmlEnum()> Checkout = 3
        <Xml.Serialization.XmlEnum()> UndoCheckout = 4
        <Xml.Serialization.XmlEnum()> Cancel = 5
        <Xml.Serialization.XmlEnum()> ForcePublish = 6
    End Enum
#End Region

#Region "CONTENT"
    ''' <summary>
    ''' The values are neither contiguous nor declared in order; LibraryItem = 7 follows Assets = 8.
    ''' A numeric loop does not visit exactly the members, but Enum.GetValues returns all of them.
    ''' AllTypes = -1 lies below every other value.
    ''' </summary>
    Public Enum CMSContentType
        <Xml.Serialization.XmlEnum()> AllTypes = -1
        <Xml.Serialization.XmlEnum()> Undefined = 0
        <Xml.Serialization.XmlEnum()> Content = 1
        <Xml.Serialization.XmlEnum()> Forms = 2
        <Xml.Serialization.XmlEnum()> Archive_Content = 3
        <Xml.Serialization.XmlEnum()> Archive_Forms = 4
        <Xml.Serialization.XmlEnum()> Assets = 8
        <Xml.Serialization.XmlEnum()> Archive_Assets = 9
        <Xml.Serialization.XmlEnum()> LibraryItem = 7
        ''' <summary>The library's files and images: the number is LibraryItem's (EkConstants.CMSContentType_Library).</summary>
        FilesAndImages = 7
        <Xml.Serialization.XmlEnum()> Multimedia = 104
        <Xml.Serialization.XmlEnum()> Archive_Media = 12
        <Xml.Serialization.XmlEnum()> NonLibraryContent = 99
        <Xml.Serialization.XmlEnum()> DiscussionTopic = 1111
        <Xml.Serialization.XmlEnum()> CatalogEntry = 3333
        ' Members other parts use (numbers follow the last one above unless a member names its like)
        [None] = Undefined
        [NonContentWithTaxonomy] = 3335
        [ArchiveContent] = Archive_Content
        [ArchiveForm] = Archive_Forms
        [ThreadedDiscussion] = 3338
        [PrivateContent] = 3339
        [ArchivesForms] = Archive_Forms
        [ArchivesContent] = Archive_Content
        [CollectionForm] = 3342
        [XmlForms] = 3343
        [Products] = 3344
        [MediaImage] = 3345
        [AssetData] = 3346
        [WebImage] = 3347
        [ArchiveForms] = Archive_Forms
        [ArchiveMedia] = Archive_Media
        [ArchiveAssets] = Archive_Assets
        [All] = AllTypes
        [ArchivedContent] = Archive_Content
        [ArchivedForms] = Archive_Forms
        [LibraryForms] = 3354
        [ImageContent] = 106
        [ImageMetadataType] = 3356
        [SingleContentMetadataType] = 3357
        [CollectionMetadataType] = 3358
        [ListSummaryMetadataType] = 3359
        [ContentMetadataType] = 3360
        [CallToActionMetadataType] = 3361
        [HyperlinkMetadataType] = 3362
        [FileMetadataType] = 3363
        [MenuMetadataType] = 3364
        [UserMetadataType] = 3365
        [CalendarEvent] = 3366
        [WebEvent_Deprecated] = 3367
        [Forum] = 3368
        [DiscussionForum] = 3369
        [ProductCatalog] = 3370
        [Catalog] = 3371
        [catalog_entry] = CatalogEntry
        [Media] = Multimedia
        [AssetBinaryFile] = 3374
        [FormsParent] = 3375
        [LibraryAssets] = 3376
        [WebNavigation] = 3377
        [WebCalendar] = 3378
        [TaxonomyNode] = 3379
        [ContentTaxonomy] = 3380
        [ContentMultiLingual] = 3381
        [EkForms] = 3382
        [Survey] = 3383
        [Asset] = Assets
        [ContentMenuAlias] = 3385
        [ContentUnion] = 3386
        [MultimediaLibrary] = 3387
        [TemplateCatalogEntry] = 3388
    End Enum
    ''' <summary>
    ''' AllTypes = -1 keeps it apart from Content, which is 0 and is also the value of an unset
    ''' field.
    ''' </summary>
    Public Enum CMSContentSubtype
        <Xml.Serialization.XmlEnum()> AllTypes = -1
        <Xml.Serialization.XmlEnum()> Content = 0
        <Xml.Serialization.XmlEnum()> PageBuilderData = 1
        <Xml.Serialization.XmlEnum()> WebEvent = 2
        <Xml.Serialization.XmlEnum()> PageBuilderMasterData = 3
        <Xml.Serialization.XmlEnum()> CTAData = 4
        <Xml.Serialization.XmlEnum()> LandingPageData = 5
        ' Members other parts use (numbers follow the last one above unless a member names its like)
        [MultilingualCopy] = 6
        [EmailArchive] = 7
        ' A page builder page and its master layout are stored as page builder data and master data.
        [PageBuilderPage] = PageBuilderData
        [PageMasterLayout] = PageBuilderMasterData
        [CTA] = 9
        [PT_Template_ContentBlock] = 10
        [Album] = 11
        [Catalog] = 12
    End Enum

    Public Enum CMSEndDateAction
        <Xml.Serialization.XmlEnum()> Undefined = 0
        <Xml.Serialization.XmlEnum()> Archive_Expire = 1
        <Xml.Serialization.XmlEnum()> Archive_Display = 2
        <Xml.Serialization.XmlEnum()> Refresh_Report = 3
        ' Members other parts use (numbers follow the last one above unless a member names its like)
        [ArchiveAndExpire] = 4
        [ArchiveAndDisplay] = 5
        [RefreshReport] = 6
        [MoveToArchiveDisplayOnly] = 7
        [ContentUnchanged] = 8
        [Expire] = Archive_Expire
        [Stop_Publish] = 10
        [UnpublishOnly] = 11
    End Enum

    Public Enum ContentApprovalMethod
        DoNotForceAllApprovers = 0
        ForceAllApprovers = 1
    End Enum

    Public Enum CMSDataType
        [DateTime] = 0
        [Double] = 1
        [Int] = 2
        [String] = 3
        ' Members other parts use (numbers follow the last one above unless a member names its like)
        [WholeNumber] = 4
        [YesNo] = 5
        [FloatingPoint] = 6
        [Text] = 7
    End Enum


    Public Enum ContentAddAction
        <Xml.Serialization.XmlEnum()> Save = 0
        <Xml.Serialization.XmlEnum()> Checkin = 1
        <Xml.Serialization.XmlEnum()> Submit = 2
        ' Members other parts use (numbers follow the last one above unless a member names its like)
        [CheckOut] = 3
        [Publish] = 4
        [Add] = 5
        [DesignChange] = 6
        [New] = 7
        [TryCheckIn] = 8
    End Enum

    Public Enum StateWanted
        checkedout = 0
        checkedin = 1
        submitted = 2
        pendingcontent = 3
        expiredcontent = 4
        refreshedcontent = 5
        newcontent = 6
    End Enum

#End Region

#Region "CALENDAR EVENTS"

    Public Enum CalendarMetaObjectType  'Object ID Of Extended Calendar
        <Xml.Serialization.XmlEnum()> None = 0
        <Xml.Serialization.XmlEnum()> EventRecurrenceId = 50
    End Enum

#End Region


#Region "FORMS CMSFormGetType"
    Public Enum CMSFormGetType
        ByFolderID = 1
        ByFormID = 2
        ByContentID = 3
        AllForms = 4
        ' Members other parts use (numbers follow the last one above unless a member names its like)
        [ById] = 5
        [All] = 6
    End Enum
    Public Enum CMSFormReportType
        DataTable = 1
        Bar = 2
        Pie = 3
        Combined = 4
        ' Members other parts use (numbers follow the last one above unless a member names its like)
        [GroupedReport] = 5
    End Enum
#End Region

#Region "MESSAGE BOARDS"
    Public Enum MessageBoardObjectType
        Content = 0
        User = 1
        CommunityGroup = 2
        MessageReply = 3
        ' Members other parts use (numbers follow the last one above unless a member names its like)
        [MessageBoard] = 4
        [Message] = 5
        [Asset] = 6
        [Group] = 7
        [Reply] = 8
        [NotSpecified] = 9
        [Comment] = 10
    End Enum
    Public Enum MessageBoardSpamControlType
        None = 0
        SameUserMessageDelay = 1
        SameUserTimeDelay = 2
        SameMessageTimeDelay = 3
        Custom = 100
    End Enum
    Public Enum MessageBoardOrderBy
        None = 0
        MessageId = 1
        UserId = 2
        DateModified = 3
        DateCreated = 4
        ' Members other parts use (numbers follow the last one above unless a member names its like)
        [Id] = MessageId
        [DateEntered] = DateCreated
        [UserIdid] = UserId
    End Enum
    Public Enum MessageBoardCommentBoxLocation
        Bottom = 0
        Top = 1
    End Enum
    Public Enum CaptchaType
        Numeric = 1
        Alphabet = 2
        AlphaNumeric = 3
        ' Members other parts use (numbers follow the last one above unless a member names its like)
        [Hybrid] = 4
        [NumbersOnly] = Numeric
        [AlphaOnly] = Alphabet
    End Enum
#End Region

    Public Enum MicroMessageMode
        User = 0
        Colleagues = 1
        TimeLine = 2
        Message = 3
        ' Members other parts use (numbers follow the last one above unless a member names its like)
        [Status] = 4
        [Friends] = 5
    End Enum
    ''' <summary>
    ''' These values repeat MessageBoardSpamControlType one for one, including Custom = 100.
    ''' </summary>
    Public Enum MicroMessageSpamControlType
        None = 0
        SameUserMessageDelay = 1
        SameUserTimeDelay = 2
        SameMessageTimeDelay = 3
        Custom = 100
    End Enum


    Public Enum AutoAddUserTypes
        <Xml.Serialization.XmlEnum()> Author
        <Xml.Serialization.XmlEnum()> Member
        ' Members other parts use (numbers follow the last one above unless a member names its like)
        [ANY]
        [AdvancedMember]
        [None]
        [TypeUnknown]
        [TypeAutoaddLDAPMember]
        [UserFromAD]
        [MemberUserFromAD]
        [Disabled]
        [ASPUser]
        [Members]
    End Enum
#Region "Search Profile"
    Public Enum SearchTypes
        <Xml.Serialization.XmlEnum()> OrWords = 0
        <Xml.Serialization.XmlEnum()> AndWords = 1
        <Xml.Serialization.XmlEnum()> ExactPhrase = 2
        <Xml.Serialization.XmlEnum()> ContainsWords = 3
        <Xml.Serialization.XmlEnum()> None = 4
        <Xml.Serialization.XmlEnum()> ContentId = 5
        ' Members other parts use (numbers follow the last one above unless a member names its like)
        [SimpleExact] = 6
        [Simple] = 7
        [Any_Word] = 8
        [All_Words] = 9
        [Exact_Phrase] = 10
        [And] = 11
        [Or] = 12
        [NotDefined] = 13
        [MatchAll] = 14
        [MatchAny] = 15
        [Understand] = 16
        [AllWords] = 17
        [AnyWords] = 18
        [BeginsWith] = 19
        [EndsWith] = 20
    End Enum

    Public Enum SearchTypesMinMax
        <Xml.Serialization.XmlEnum()> Before = 0
        <Xml.Serialization.XmlEnum()> Between = 1
        <Xml.Serialization.XmlEnum()> After = 2
        <Xml.Serialization.XmlEnum()> Equals = 3
        <Xml.Serialization.XmlEnum()> None = 4
        ' Members other parts use (numbers follow the last one above unless a member names its like)
        [EkNumberIsMore] = After
        [EkNumberIsLess] = Before
        [EkNumberIsBetween] = Between
        [EkNumberEquals] = [Equals]
        [GreaterThan_Equal] = 9
        [IsNotNull] = 10
        [Less_Than] = 11
    End Enum

    Public Enum SearchTypesCompare
        <Xml.Serialization.XmlEnum()> Equals = 0
        <Xml.Serialization.XmlEnum()> NotEquals = 1
        <Xml.Serialization.XmlEnum()> None = 2
        ' Members other parts use (numbers follow the last one above unless a member names its like)
        [EkStringIs] = [Equals]
        [EkStringIsNot] = NotEquals
        [EkStringIsLike] = 5
        [dbEquals] = [Equals]
        [AND] = 7
        [OR] = 8
        [Exact] = 9
        [InCriteria] = 10
    End Enum

#End Region

#Region "Site search in webapp"
    Public Enum SearchItemStyle
        <Xml.Serialization.XmlEnum()> searchText = 0
        <Xml.Serialization.XmlEnum()> searchNumeric = 1
        <Xml.Serialization.XmlEnum()> searchDate = 2
        <Xml.Serialization.XmlEnum()> searchBool = 3
        <Xml.Serialization.XmlEnum()> searchSelect = 4
        <Xml.Serialization.XmlEnum()> searchMultiSelect = 5
        <Xml.Serialization.XmlEnum()> searchByte = 6
        <Xml.Serialization.XmlEnum()> searchDouble = 7
        <Xml.Serialization.XmlEnum()> searchFloat = 8
        <Xml.Serialization.XmlEnum()> searchInteger = 9
        <Xml.Serialization.XmlEnum()> searchLong = 10
        <Xml.Serialization.XmlEnum()> searchShort = 11
        ' Members other parts use (numbers follow the last one above unless a member names its like)
        [ExactMatchText] = 12
        [DropDown] = 13
        [CheckBox] = 14
        [FormInput] = 15
        [NumberRange] = 16
        [NumberLessThan] = 17
        [DateRelative] = 18
        [SelectCriteria] = 19
        [SelectOne] = 20
        [Text] = 21
        [Toggle] = 22
    End Enum

    Public Enum SearchEngineType
        Google = 0
        Bing = 1
        Yahoo = 2
        Other = 3
        None = 4
        ' Members other parts use (numbers follow the last one above unless a member names its like)
        [Unknown] = 5
    End Enum

#End Region

#Region "Metadata Definitions"
    Public Enum CustomPropertyStyleType
        Text = 0
        SingleSelect = 1
        MultiSelect = 2
    End Enum

    Public Enum CustomPropertyItemDataType
        [String] = 0
        [Boolean] = 1
        [Numeric] = 2
        [DateTime] = 3
        ' Members other parts use (numbers follow the last one above unless a member names its like)
        [Date] = 4
        [Number] = 5
        [YesNo] = 6
    End Enum

    ''' <summary>
    ''' Content = 0 and TaxonomyNode = 20 are the same numbers as in CMSObjectTypes, but written as
    ''' literals, so they do not follow a change there.
    ''' </summary>
    Public Enum CustomPropertyObjectType
        Content = 0
        TaxonomyNode = 20
        ' Members other parts use (numbers follow the last one above unless a member names its like)
        [Taxonomy] = 21
    End Enum
#End Region


    Public Enum DefaultDeviceModels
        Generic = 0
        GenericMobile = 1
        ' Members other parts use (numbers follow the last one above unless a member names its like)
        [DESKTOP] = 2
        [Default] = 3
        [FALLBACK] = 4
        [DesktopComputer] = 5
        [MobilePhone] = 6
        [Unknown] = 7
    End Enum

#Region "Custom Attributes"
    Public Enum CustomAttributeValueTypes
        <Xml.Serialization.XmlEnum()> [String] = 0
        <Xml.Serialization.XmlEnum()> [Boolean] = 1
        <Xml.Serialization.XmlEnum()> [Numeric] = 2
        <Xml.Serialization.XmlEnum()> [Date] = 3
        <Xml.Serialization.XmlEnum()> Notification = 4
        <Xml.Serialization.XmlEnum()> Category = 5
        <Xml.Serialization.XmlEnum()> CategoryProperties = 6
        <Xml.Serialization.XmlEnum()> SelectList = 7
        <Xml.Serialization.XmlEnum()> MultiSelectList = 8
        <Xml.Serialization.XmlEnum()> ThreadedDiscussion = 9
        ' Members other parts use (numbers follow the last one above unless a member names its like)
        [BooleanType] = 14
        [DateTimeType] = 15
        [MultiSelect] = 16
        [DateField] = 17
        [Multiple] = 18
        [List] = 19
        [MultilineList] = 20
        [Subscription] = 21
        [Privacy] = 22
        [File] = 23
        [CheckBox] = 24
        [MultiChoice] = 25
    End Enum

#End Region


#Region "Object Types for Properties"
    ''' <summary>
    ''' These values are used with the Property (aka attributes) classes.
    ''' </summary>
    Public Enum ObjectPropertyValueTypes
        ''' <summary>
        ''' The names and numbers are the same as in CustomAttributeValueTypes, so a value casts
        ''' between the two unchanged and writes the same XML text.
        ''' </summary>
        <Xml.Serialization.XmlEnum()> [String] = 0
        <Xml.Serialization.XmlEnum()> [Boolean] = 1
        <Xml.Serialization.XmlEnum()> [Numeric] = 2
        <Xml.Serialization.XmlEnum()> [Date] = 3
        <Xml.Serialization.XmlEnum()> Notification = 4
        <Xml.Serialization.XmlEnum()> Category = 5
        <Xml.Serialization.XmlEnum()> CategoryProperties = 6
        <Xml.Serialization.XmlEnum()> SelectList = 7
        <Xml.Serialization.XmlEnum()> MultiSelectList = 8
        <Xml.Serialization.XmlEnum()> ThreadedDiscussion = 9
        ' Members other parts use (numbers follow the last one above unless a member names its like)
        [DateTime] = 10
        [BooleanType] = 11
        [LongNumberType] = 12
        [WholeNumberType] = 13
        [DecimalNumberType] = 14
        [DateTimeType] = 15
        [ForumSubscribe] = 16
    End Enum
    Public Enum ObjectPropertyNotificationType
        <Xml.Serialization.XmlEnum()> Add = 0
        <Xml.Serialization.XmlEnum()> Publish = 1
    End Enum
    Public Enum ObjectPropertyDisplayTypes
        <Xml.Serialization.XmlEnum()> TextBox = 0
        <Xml.Serialization.XmlEnum()> TextArea = 1
        <Xml.Serialization.XmlEnum()> Hidden = 2
        <Xml.Serialization.XmlEnum()> CheckBox = 3
        <Xml.Serialization.XmlEnum()> RadioButton = 4
        <Xml.Serialization.XmlEnum()> DropdownList = 5
        <Xml.Serialization.XmlEnum()> MultiSelectList = 6
        ' Members other parts use (numbers follow the last one above unless a member names its like)
        [ReadOnly] = 7
        [Listbox] = 8
        [Multiline] = 9
    End Enum
#End Region

    Public Enum RuleTemplateType
        <Xml.Serialization.XmlEnum()> Condition = 0
        <Xml.Serialization.XmlEnum()> Action = 1
        <Xml.Serialization.XmlEnum()> ActionTrue = 2
        <Xml.Serialization.XmlEnum()> ActionFalse = 3
    End Enum

#Region "LDAP Defs"
    Public Enum LDAPBaseType
        <Xml.Serialization.XmlEnum()> Domain = 0
        <Xml.Serialization.XmlEnum()> Organization = 1
        ' Members other parts use (numbers follow the last one above unless a member names its like)
        [OU] = 2
        [O] = Organization
    End Enum

    Public Enum LDAPServerType
        <Xml.Serialization.XmlEnum()> ActiveDirectory = 0
        <Xml.Serialization.XmlEnum()> Novell = 1
        <Xml.Serialization.XmlEnum()> Sun = 2
        <Xml.Serialization.XmlEnum()> Other = 3
        ' Members other parts use (numbers follow the last one above unless a member names its like)
        [OpenLDAP] = 4
    End Enum

    Public Enum LDAPEncryptionType
        <Xml.Serialization.XmlEnum()> None = 0
        <Xml.Serialization.XmlEnum()> SSL = 1
        ' Members other parts use (numbers follow the last one above unless a member names its like)
        [enablessl] = SSL
    End Enum

#End Region

    ''' <summary>
    ''' All is 1, just above None, not the highest value; Warning (2) and Error (3) lie above it.
    ''' </summary>
    Public Enum LogLevel
        None = 0
        All = 1
        Warning = 2
        [Error] = 3
    End Enum

    ''' <summary>
    ''' Exclude is 0, so an unset MapTypes means Exclude, though it is not the first line.
    ''' </summary>
    Public Enum MapTypes
        Include = 1
        Exclude = 0
        DontConsider = 2
    End Enum

    'URL ALIASING
#Region "URL Alias Enums"
    Public Enum UrlAliasDeleteType
        Site = 0
        Link = 1
        Folder = 2
        Taxonomy = 3
        ' Members other parts use (numbers follow the last one above unless a member names its like)
        [Library] = 4
    End Enum

    ''' <summary>
    ''' The Description text is separate from the member name, though here the two are spelled
    ''' alike. Renaming either one leaves the other unchanged.
    ''' </summary>
    Public Enum AliasRuleType
        <ComponentModel.Description("None")> None = 0
        <ComponentModel.Description("Taxonomy")> Taxonomy = 1
        <ComponentModel.Description("Folder")> Folder = 2
        <ComponentModel.Description("Manual")> Manual = 3
        <ComponentModel.Description("User")> User = 4
        <ComponentModel.Description("Group")> Group = 5
        <ComponentModel.Description("RegEx")> RegEx = 6
        ' Members other parts use (numbers follow the last one above unless a member names its like)
        [CommunityGroup] = 7
        [Path] = 8
        [Content] = 9
        [DirectoryLevel] = 10
        [ByAsset] = 11
        [UserDefined] = 12
        [AssetSinglePage] = 13
        [CmsPageManual] = 14
        [Automatic] = 15
        [DisplayCommunityGroup] = 16
        [DisplayCommunityMember] = 17
        [Custom] = Manual
    End Enum
    Public Enum UrlAliasingOrderBy
        None = 0
        ContentId = 1
        ContentLanguage = 2
        ContentTitle = 3
        IsDefault = 4
        IsEnabled = 5
        Target = 6
        SiteId = 7
        QueryString = 8
        FileExtension = 9
        DisplayAlias = 10
        ' Members other parts use (numbers follow the last one above unless a member names its like)
        [AliasId] = 11
        [LibraryId] = 12
        [Inactive] = 13
        [Language] = 14
        [Default] = 15
    End Enum
    Public Enum UrlAliasSearchField
        None = 0
        All = 1
        ContentId = 2
        ContentTitle = 3
        Target = 4
        [Alias] = 5
        ' Members other parts use (numbers follow the last one above unless a member names its like)
        [TargetUrl] = 6
        [AliasName] = 7
        [QueryString] = 8
        [QueryandAlias] = 9
        [Any] = 10
    End Enum
    Public Enum QueryStringActionType
        None = 0
        Replace = 1
        Append = 2
        Resolve = 3
        ' Members other parts use (numbers follow the last one above unless a member names its like)
        [Override] = 4
        [Merge] = 5
        [RemoveQueryString] = 6
        [AppendQueryString] = 7
        [ReplaceQueryString] = 8
        [MergeQueryString] = 9
        [Default] = 10
        [Delete] = 11
    End Enum
    Public Enum CommunityAliasType
        User = 1
        Group = 2
        ' Members other parts use (numbers follow the last one above unless a member names its like)
        [CommunityGroup] = 3
        [Profile] = 4
        [UserProfile] = 5
    End Enum
    Public Enum CommunityAliasOrderBy
        None = 0
        Active = 1
        AliasPath = 2
        Type = 3
    End Enum
#End Region

    Public Enum RegExPriority
        ''' <summary>
        ''' The names rise in priority as the number falls: High is 100 and Low is 300, with None at
        ''' 10000 above all three. Because no member is 0, an unset value holds no named priority.
        ''' </summary>
        None = 10000
        High = 100
        Medium = 200
        Low = 300
        ' Members other parts use (numbers follow the last one above unless a member names its like)
        [Regular] = 10001
        [OutOfRange] = 10002
        [HighPriority] = 10003
        [MediumPriority] = 10004
        [LowPriority] = 10005
        [Filter] = 10006
        [Normal] = 10007
        [Undefined] = 10008
    End Enum

    Public Enum RegExOrderBy
        [None] = 0
        Priority = 1
        Expression = 2
        Target = 3
        Active = 4
        ExpressionName = 5
        TransformedUrl = 6
        ' Members other parts use (numbers follow the last one above unless a member names its like)
        [Ordinal] = 7
        [DisplayOrder] = 8
        [IsEnabled] = 9
        [SortOrder] = 10
        [ExpressionMap] = 11
    End Enum

    Public Enum RegExAliasSearchField
        None = 0
        All = 1
        ExpressionName = 2
        TransformedUrl = 3
        ' Members other parts use (numbers follow the last one above unless a member names its like)
        [Expression] = 4
    End Enum
    Public Enum TargetType
        None = 0
        Content = 1
        User = 2
        Group = 3
        ' Members other parts use (numbers follow the last one above unless a member names its like)
        [UserGroup] = 4
        [Users] = 5
        [CommunityGroup] = 6
        [ContentItem] = Content
        [EkItem] = Content
        [Library] = 9
        [Community] = 10
    End Enum

    Public Enum AutoAliasType
        Taxonomy = 1
        Folder = 2
        ' Members other parts use (numbers follow the last one above unless a member names its like)
        [Collection] = 3
        [Path] = 4
        [Content] = 5
        [Automatic] = 6
        [Default] = 7
    End Enum

    Public Enum AutoAliasSearchField
        None = 0
        All = 1
        SourceName = 2
        ' Members other parts use (numbers follow the last one above unless a member names its like)
        [Source] = 3
        [Name] = 4
        [Id] = 5
    End Enum

    Public Enum AutoAliasOrderBy
        None = 0
        ContentLanguage = 1
        SourceName = 2
        Active = 3
        Type = 4
        ' Members other parts use (numbers follow the last one above unless a member names its like)
        [Id] = 5
        [Alias] = 6
        [Priority] = 7
        [Source] = 8
        [LanguageId] = 9
    End Enum

    ''' <summary>
    ''' None carries no Description attribute, so a description lookup on it finds none. The other
    ''' three descriptions contain spaces and differ from their member names.
    ''' </summary>
    Public Enum AutoAliasNameType
        None = 0
        <ComponentModel.Description("Content Title")> ContentTitle = 1
        <ComponentModel.Description("Content Id")> ContentId = 2
        <ComponentModel.Description("Content Id And Language")> ContentIdAndLanguage = 3
        ' Members other parts use (numbers follow the last one above unless a member names its like)
        [Title] = 4
        [PageId] = 5
        [SourceIdParm] = 6
        [IDNumber] = 7
        [NoRule] = 8
        [AssetId] = 9
        [Default] = 10
        [ID] = 11
    End Enum

    Public Enum SyncConflictTypes
        Content = 0
        Folder = 1
        User = 2  ' synchronizeduserid
        Metadata = 3
        Emailmessage = 4
    End Enum

    Public Enum TargetTemplateSource
        None = 0
        Quicklink
        Taxonomy
        ' Members other parts use (numbers follow the last one above unless a member names its like)
        [Content]
        [InheritContentTemplate]
        [SmartSearch]
        [CMSPage]
    End Enum

#Region "Campaign Management Enum"


    Public Enum SubscriberListType
        List
        Segment
    End Enum

    ''' <summary>
    ''' Every value is negative (-24 to -16). The 0 of an unset field is not a member, so
    ''' XmlSerializer throws when it writes one.
    ''' </summary>
    Public Enum MarketingActivityType
        <Xml.Serialization.XmlEnum()> formSubmit = -24
        <Xml.Serialization.XmlEnum()> campaignEmailBounce = -23
        <Xml.Serialization.XmlEnum()> campaignWebinarAttended = -22
        <Xml.Serialization.XmlEnum()> campaignWebinarRegistered = -21
        <Xml.Serialization.XmlEnum()> campaignEmailUnsubscribe = -20
        <Xml.Serialization.XmlEnum()> campaignEmailForward = -19
        <Xml.Serialization.XmlEnum()> campaignEmailClick = -18
        <Xml.Serialization.XmlEnum()> campaignEmailOpen = -17
        <Xml.Serialization.XmlEnum()> campaignEmailSent = -16
    End Enum

#End Region

#Region "Widget CSP"
    Public Enum EditMode
        None = 0
        Inserting = 1
        Updating = 2
        Deleting = 3
        ' Members other parts use (numbers follow the last one above unless a member names its like)
        [Add] = 4
        [Delete] = 5
        [Update] = 6
        [AddToDB] = 7
        [DeleteFromDB] = 8
    End Enum

    Public Enum CMSTaskItemType As Integer
        ContentItem = 1
        TaskItem = 2
        TasksAssignedToUserID = 3
        TasksAssignedToUserGroupID = 4
        TasksWithContentAssToUserID = 5
        TasksWithContentAssToUserGroupID = 6
        TasksAssignedByUserID = 7
        TasksByState = 8
        TasksAssignedToOrAssignedByUserID = 9
        TasksAssignedToUserGroupOrAssignedByUserID = 10
        TasksByStateAndContentID = 11
        AllTasks = 12
        TasksAssignedToUserContentIDState = 13
        TaskAssignedToUserState = 14
        TaskAssignedToUserOrUserGroupState = 15
        TaskWithContentAsgnToUserGroupWithState = 16
        TaskTitle = 17
        TasksCreatedBy = 18
        TasksAssignedToUserInGroupOrGroup = 19
        TaskPendingWithContent = 20
        TasksAssignedByUserContentIDState = 21
        BlogCommentItem = 22
        TopicReplyItem = 23
    End Enum
#End Region

    Public Enum CRUDMode
        None = 0
        Create = 1
        Read = 2
        Update = 3
        Delete = 4
        ' Members other parts use (numbers follow the last one above unless a member names its like)
        [add] = 5
        [fetch] = 6
        [Remove] = 7
        [GetItem] = 8
    End Enum

    Public Enum DataState
        Unchanged = 0
        Added = 1
        Updated = 2
        Deleted = 3
        ' Members other parts use (numbers follow the last one above unless a member names its like)
        [New] = 4
        [Delete] = 5
        [Removed] = 6
        [Changed] = 7
    End Enum

#Region "Activity enums"
    ''' <summary>
    ''' Many member names here also appear in EmailMessageTypes, but with different numbers. For
    ''' example, UserActivityBlogPost is 7 here and 25 there. Converting by name keeps the activity;
    ''' an integer cast picks a different one.
    ''' </summary>
    Public Enum ActivityType
        <Xml.Serialization.XmlEnum()> All = 0
        <Xml.Serialization.XmlEnum()> GroupActivityBlogPost = 1
        <Xml.Serialization.XmlEnum()> GroupActivityBlogComment = 2
        <Xml.Serialization.XmlEnum()> GroupActivityForumPost = 3
        <Xml.Serialization.XmlEnum()> GroupActivityForumReply = 4
        <Xml.Serialization.XmlEnum()> GroupActivityAddWorkspaceItem = 5
        <Xml.Serialization.XmlEnum()> GroupActivityEditWorkspaceItem = 6
        <Xml.Serialization.XmlEnum()> UserActivityBlogPost = 7
        <Xml.Serialization.XmlEnum()> UserActivityBlogComment = 8
        <Xml.Serialization.XmlEnum()> UserActivityForumPost = 9
        <Xml.Serialization.XmlEnum()> UserActivityForumReply = 10
        <Xml.Serialization.XmlEnum()> UserActivityAddWorkspaceItem = 11
        <Xml.Serialization.XmlEnum()> UserActivityEditWorkspaceItem = 12
        <Xml.Serialization.XmlEnum()> UserActivityContentMessageboardPost = 13
        <Xml.Serialization.XmlEnum()> UserActivityContentMessageboardReply = 14
        <Xml.Serialization.XmlEnum()> UserActivityUserMessageboardPost = 15
        <Xml.Serialization.XmlEnum()> UserActivityUserMessageboardReply = 16
        <Xml.Serialization.XmlEnum()> GroupActivityMessageboardPost = 17
        <Xml.Serialization.XmlEnum()> GroupActivityMessageboardReply = 18
        <Xml.Serialization.XmlEnum()> UserActivityMicroMessage = 19
        <Xml.Serialization.XmlEnum()> UserActivityAddContent = 20
        <Xml.Serialization.XmlEnum()> UserActivityEditContent = 21
        <Xml.Serialization.XmlEnum()> UserActivityCreateCommunityGroup = 22
        <Xml.Serialization.XmlEnum()> UserActivityJoinCommunityGroup = 23
        <Xml.Serialization.XmlEnum()> UserActivityAddColleague = 24
        <Xml.Serialization.XmlEnum()> UserActivityAddCalendarEvent = 25
        <Xml.Serialization.XmlEnum()> UserActivityEditCalendarEvent = 26
        <Xml.Serialization.XmlEnum()> GroupActivityAddCalendarEvent = 27
        <Xml.Serialization.XmlEnum()> GroupActivityEditCalendarEvent = 28
        <Xml.Serialization.XmlEnum()> GroupActivityGroupDocumentMessageboardPost = 29
        ' Members other parts use (numbers follow the last one above unless a member names its like)
        [BlogPost] = 30
        [BlogComment] = 31
        [DiscussionBoardTopic] = 32
        [DiscussionBoardReply] = 33
        [PollComment] = 34
        [PollCommentReply] = 35
        [Survey] = 36
        [SurveyComment] = 37
        [Article] = 38
        [ArticleComment] = 39
        [Calendar] = 40
        [CalendarComment] = 41
        [CalendarCommentReply] = 42
        [MicroMessage] = UserActivityMicroMessage
        [DiscussionBoardMessage] = 44
        [DiscussionBoardMessageReply] = 45
        [Note] = 46
        [NoteComment] = 47
        [NoteCommentReply] = 48
        [Poll] = 49
        [ForumReplyCreated] = 50
        [ForumReplyEdited] = 51
        [ForumReplyDeleted] = 52
        [ForumThreadCreated] = 53
        [ForumThreadEdited] = 54
        [ForumThreadDeleted] = 55
        [BlogEntryCreated] = 56
        [BlogEntryEdited] = 57
        [BlogEntryDeleted] = 58
        [BlogCommentAdded] = 59
        [BlogCommentDeleted] = 60
        [GroupJoinRequestApproved] = 61
        [GroupJoinRequestSent] = 62
        [RequestApprovalEvent] = 63
        [Edited] = 64
        [CheckedOut] = 65
        [CheckedIn] = 66
        [AssetAdd] = 67
        [AssetUpdate] = 68
        [ContentComment] = 69
        [Document] = 70
        [DocumentApprove] = 71
        [DocumentComment] = 72
        [ForumPost] = 73
        [ForumReply] = 74
        [GroupBlogComment] = 75
        [GroupBlogPost] = 76
        [GroupDocument] = 77
        [GroupDocumentApprove] = 78
        [GroupDocumentComment] = 79
        [GroupForumPost] = 80
        [GroupForumReply] = 81
        [ContentNewItemUnapproved] = 82
        [ContentAddedAssetToCart] = 83
        [ContentCheckedOut] = 84
        [ContentApproved] = 85
        [ContentCheckedIn] = 86
        [ContentDecline] = 87
        [ContentSubmittedForApproval] = 88
        [ContentUsedAsAsset] = 89
        [ReportScheduledReportCreated] = 90
        [ReportScheduledReportFailed] = 91
        [ReportScheduledReportUpdated] = 92
        [ReportGenerateFailed] = 93
        [CalendarEventCanceled] = 94
        [CalendarEventDeleted] = 95
        [CalendarEventPublished] = 96
        [CalendarEventUnpublished] = 97
        [ContentError] = 98
        [ReportError] = 99
        [CalendarEventError] = 100
        [ContentWorkAlertResponse] = 101
        [ReportScheduled] = 102
        [ContentAddedToBookmarks] = 103
        [CalendarEventCreated] = 104
        [ContentDeleted] = 105
        [CalendarEventUpdated] = 106
        [ContentUpdated] = 107
        [ContentAliasCreated] = 108
        [ContentAliasUpdated] = 109
        [ContentUpdatedNonMajorVersion] = 110
    End Enum
    Public Enum ActivityScope
        None = 0
        User = 1
        CommunityGroup = 2
        ' Members other parts use (numbers follow the last one above unless a member names its like)
        [Event] = 3
        [GlobalMessage] = 4
        [Local] = 5
    End Enum
    Public Enum ActivityFeedType
        User = 1
        CommunityGroup = 2
        Activity = 3
    End Enum

    ''' <summary>
    ''' Content, Folder, User, BlogPost, DiscussionTopic, CommunityGroup and MicroMessage take their
    ''' numbers from CMSObjectTypes (0, 1, 2, 11, 18, 19 and 24). Renumbering that enum renumbers
    ''' these too. The message-board members (101 to 104) and Custom (-1) lie outside
    ''' CMSObjectTypes' range of 0 to 25, so they cannot collide with it.
    ''' </summary>
    Public Enum ActivityObjectType
        <Xml.Serialization.XmlEnum()> Custom = -1
        <Xml.Serialization.XmlEnum()> Content = CMSObjectTypes.Content
        <Xml.Serialization.XmlEnum()> Folder = CMSObjectTypes.Folder
        <Xml.Serialization.XmlEnum()> User = CMSObjectTypes.User
        <Xml.Serialization.XmlEnum()> BlogPost = CMSObjectTypes.BlogPost
        <Xml.Serialization.XmlEnum()> DiscussionTopic = CMSObjectTypes.DiscussionTopic
        <Xml.Serialization.XmlEnum()> CommunityGroup = CMSObjectTypes.CommunityGroup
        <Xml.Serialization.XmlEnum()> UserMessageBoard = 101
        <Xml.Serialization.XmlEnum()> GroupMessageBoard = 102
        <Xml.Serialization.XmlEnum()> ContentMessageBoard = 103
        <Xml.Serialization.XmlEnum()> GroupDocumentMessageBoard = 104
        <Xml.Serialization.XmlEnum()> MicroMessage = CMSObjectTypes.MicroMessage
        ' Members other parts use (numbers follow the last one above unless a member names its like)
        [Topic]
    End Enum

    Public Enum ActivityActionType
        <Xml.Serialization.XmlEnum()> All = 0
        <Xml.Serialization.XmlEnum()> Add = 1
        <Xml.Serialization.XmlEnum()> Edit = 2
        <Xml.Serialization.XmlEnum()> Delete = 3
        <Xml.Serialization.XmlEnum()> Replies = 4
        ' Members other parts use (numbers follow the last one above unless a member names its like)
        [RepliesAdded] = 5
    End Enum

    Public Enum ActivityActionSource
        <Xml.Serialization.XmlEnum()> All = 0
        <Xml.Serialization.XmlEnum()> Colleague = 1
        <Xml.Serialization.XmlEnum()> CommunityGroup = 2
    End Enum
#End Region

#Region "Subscriptions"

    Public Enum SubscriptionPropertyNotificationTypes
        <Xml.Serialization.XmlEnum()> Always = 0
        <Xml.Serialization.XmlEnum()> Initial = 1
        <Xml.Serialization.XmlEnum()> Never = 2
        ' Members other parts use (numbers follow the last one above unless a member names its like)
        [SubscriptionSuppressed] = 3
        [Suppress] = 4
        [None] = 5
    End Enum

    ''' <summary>
    ''' Never is 4; 2 and 3 have no member.
    ''' </summary>
    Public Enum NotificationType
        <Xml.Serialization.XmlEnum()> All = 0
        <Xml.Serialization.XmlEnum()> Replies = 1
        <Xml.Serialization.XmlEnum()> Never = 4
        ' Members other parts use (numbers follow the last one above unless a member names its like)
        [Deleted] = 5
        [IGOff] = 6
        [Unsubscribe] = 7
        [None] = 8
        [FolderAndContent] = 9
    End Enum
#End Region

    Public Enum EmailMessageTypes
        <Xml.Serialization.XmlEnum()> OptOut = 0
        <Xml.Serialization.XmlEnum()> Unsubscribe = 1
        <Xml.Serialization.XmlEnum()> DefaultMessage = 2
        <Xml.Serialization.XmlEnum()> Verification = 3
        <Xml.Serialization.XmlEnum()> RequestResetPassword = 4
        <Xml.Serialization.XmlEnum()> FriendInvitation = 5
        <Xml.Serialization.XmlEnum()> SiteInvitation = 6
        <Xml.Serialization.XmlEnum()> PrivateMessage = 7
        <Xml.Serialization.XmlEnum()> GroupInvitation = 8
        <Xml.Serialization.XmlEnum()> NewForumTopic = 9
        <Xml.Serialization.XmlEnum()> ForumPost = 10
        <Xml.Serialization.XmlEnum()> BlogComment = 11
        <Xml.Serialization.XmlEnum()> UserJournalComment = 12
        <Xml.Serialization.XmlEnum()> GroupBlogComment = 13
        <Xml.Serialization.XmlEnum()> ResetPassword = 14
        <Xml.Serialization.XmlEnum()> OrderReceived = 15
        <Xml.Serialization.XmlEnum()> OrderShipped = 16
        <Xml.Serialization.XmlEnum()> OrderCancelled = 17
        <Xml.Serialization.XmlEnum()> OrderCompleted = 18
        <Xml.Serialization.XmlEnum()> ModeratedBlogComment = 19
        <Xml.Serialization.XmlEnum()> GroupActivityBlogPost = 20
        <Xml.Serialization.XmlEnum()> GroupActivityForumPost = 21
        <Xml.Serialization.XmlEnum()> GroupActivityForumReply = 22
        <Xml.Serialization.XmlEnum()> GroupActivityAddWorkspaceItem = 23
        <Xml.Serialization.XmlEnum()> GroupActivityEditWorkspaceItem = 24
        <Xml.Serialization.XmlEnum()> UserActivityBlogPost = 25
        <Xml.Serialization.XmlEnum()> UserActivityForumPost = 26
        <Xml.Serialization.XmlEnum()> UserActivityForumReply = 27
        <Xml.Serialization.XmlEnum()> UserActivityAddWorkspaceItem = 28
        <Xml.Serialization.XmlEnum()> UserActivityEditWorkspaceItem = 29
        <Xml.Serialization.XmlEnum()> UserActivityUserMessageboardPost = 30
        <Xml.Serialization.XmlEnum()> UserActivityUserMessageboardReply = 31
        <Xml.Serialization.XmlEnum()> GroupActivityGroupMessageboardPost = 32
        <Xml.Serialization.XmlEnum()> GroupActivityGroupMessageboardReply = 33
        <Xml.Serialization.XmlEnum()> UserActivityBlogComment = 34
        <Xml.Serialization.XmlEnum()> GroupActivityBlogComment = 35
        <Xml.Serialization.XmlEnum()> UserActivityMicroMessage = 36
        <Xml.Serialization.XmlEnum()> UserActivityContentMessageboardPost = 37
        <Xml.Serialization.XmlEnum()> UserActivityContentMessageboardReply = 38
        <Xml.Serialization.XmlEnum()> UserActivityAddContent = 39
        <Xml.Serialization.XmlEnum()> UserActivityEditContent = 40
        <Xml.Serialization.XmlEnum()> UserActivityCreateCommunityGroup = 41
        <Xml.Serialization.XmlEnum()> UserActivityJoinCommunityGroup = 42
        <Xml.Serialization.XmlEnum()> UserActivityAddColleague = 43
        <Xml.Serialization.XmlEnum()> UserActivityAddCalendarEvent = 44
        <Xml.Serialization.XmlEnum()> UserActivityEditCalendarEvent = 45
        <Xml.Serialization.XmlEnum()> GroupActivityAddCalendarEvent = 46
        <Xml.Serialization.XmlEnum()> GroupActivityEditCalendarEvent = 47
        <Xml.Serialization.XmlEnum()> EmailMessageReply = 48
        <Xml.Serialization.XmlEnum()> ReportForumPost = 49
        <Xml.Serialization.XmlEnum()> NewModeratedForumTopic = 50
        <Xml.Serialization.XmlEnum()> BlogPost = 51
        <Xml.Serialization.XmlEnum()> GroupBlogPost = 52
        <Xml.Serialization.XmlEnum()> UserJournalPost = 53
        <Xml.Serialization.XmlEnum()> OrderReceivedToAdmin = 54
        <Xml.Serialization.XmlEnum()> OptInVerification = 55
        <Xml.Serialization.XmlEnum()> OptOutVerification = 56
        <Xml.Serialization.XmlEnum()> GroupActivityGroupDocumentMessageboardPost = 57
        ' Members other parts use (numbers follow the last one above unless a member names its like)
        [GroupInvite] = 58
        [SiteInvite] = 59
        [WebSiteInvite] = 60
        [WebSiteInviteNonMember] = 61
        [ReportMessage] = 62
        [AddTopic] = 63
        [PrivateMessageIsReceived] = 64
        [FriendInvite] = 65
        [CommunityGroupInviteUser] = 66
        [ActivateAccount] = 67
        [RequestPasswordReset] = 4
        [CheckedInContentMenusReady] = 69
        [CheckedInContentReady] = 70
        [CheckedInContentPages] = 71
        [CheckedInGroupsMenusReady] = 72
        [CheckedInGroupsReady] = 73
        [CommunityDashboardReady] = 74
        [CommunityDashboardMenusReady] = 75
        [MicroblogReady] = 76
        [CommunityMessageBoardMenusReady] = 77
        [CommunityMessageBoardReady] = 78
        [ForumReady] = 79
        [ForumPageMenusReady] = 80
        [GroupForumMenusReady] = 81
        [GroupForumReady] = 82
        [MicroblogPageMenusReady] = 83
        [BlogPagesReady] = 84
        [ContentRequiresApproval] = 85
        [IndividualTranslationWorkCompleted] = 86
        [NewBlogComment] = 87
        [NewBlogCommentNoCommunity] = 88
        [NewGroupDiscussionTopic] = 89
        [NewGroupDiscussionTopicReply] = 90
        [NewGroupDiscussionTopicInitial] = 91
        [NewGroupDiscussionTopicReplyInitial] = 92
        [SiteRegistrationConfirmed] = 93
        [CommunityRegisterationConfirmed] = 94
        [SiteRegistrationPending] = 95
        [CommunityRegisterationPending] = 96
        [NewBlogCommentNoCommunitySystemOnly] = 97
        [NewBlogCommentSystemOnly] = 98
        [ResetPasswordRequest] = 4
        [UserRegistration] = 100
    End Enum

#Region "TplateTaxonomy Enums"
    Public Enum TaxonomyItemType
        Content = 0
        ''' <summary>
        ''' From User through ContentHistory the values are implicit, each one more than the line
        ''' above. A member inserted among them renumbers every later member up to ContentHistory.
        ''' </summary>
        User
        Group
        Blogs
        Forum
        UriFavorite
        Task
        ActiveContent
        ArchivedContent
        Locale
        FolderChildren
        FolderDescendants
        FolderTree
        MenuTree
        TaxonomyTree
        Library
        ContentHistory
        ''' <summary>
        ''' The numbers jump from 16 (ContentHistory, counted up from Content = 0) to 101. Each
        ''' Archive_ member is its base member plus 1000, so OfficeDoc 101 becomes 1101 and Images
        ''' 106 becomes 1106. The lines are not in numeric order: Images (106) comes before
        ''' MultiMedia (104). MultiMedia 104 and CatalogEntry 3333 match CMSContentType.Multimedia
        ''' and CMSContentType.CatalogEntry.
        ''' </summary>
        OfficeDoc = 101
        ManagedFiles = 102
        Assets = 103
        Images = 106
        MultiMedia = 104
        Archive_OfficeDoc = 1101
        Archive_ManagedFiles = 1102
        Archive_Assets = 1103
        Archive_Images = 1106
        Archive_MultiMedia = 1104
        CatalogEntry = 3333
        ' Members other parts use (numbers follow the last one above unless a member names its like)
        [CommunityGroup]
        [Blog]
        [Folder]
        [StaticXmlConfig]
        [DynamicXmlConfig]
        [DynamicWidget]
        [StaticWidget]
        [Menu]
        [ContentChild]
        [ContentFolder]
        [ContentTaxonomy]
        [SitemapTaxonomy]
        [List]
        [Root]
        [UserGroup]
    End Enum

    Public Enum TaxonomyItemsSortOrder
        taxonomy_item_display_order = 0
        content_title = 1
        date_created = 2
        last_edit_date = 3
        go_live = 4
        content_view_count = 5
        content_rating_average = 6
        ' Members other parts use (numbers follow the last one above unless a member names its like)
        [Custom] = 7
        [AssignedOrder] = 8
        [Ordinal] = 9
        [SortOrder] = 10
    End Enum

    Public Enum TaxonomyType
        Content = 0
        ''' <summary>
        ''' The values are implicit: User 1, Group 2, Locale 3, Undefined 4. TaxonomyConfiguration
        ''' gives Content, User and Group the same numbers, 0 to 2, explicitly.
        ''' </summary>
        User
        Group
        Locale
        Undefined

        ' Members other parts use (numbers follow the last one above unless a member names its like)
        [Folder]
        [All]
        [Category]
        [Global]
        [CommunityGroup]
        [CommunityUser]
        [GroupCategory]
        [None]
        [UserCategory]
    End Enum

    Public Enum TaxonomyConfiguration
        Content = 0
        User = 1
        Group = 2
    End Enum
#End Region

#Region "a/b test status"


    ''' <summary>
    ''' The values are implicit, Today = 0 to LastYearToDate = 16. A period added anywhere but the
    ''' end renumbers the ones after it.
    ''' </summary>
    Public Enum KPIPeriod
        Today
        Yesterday
        SameDayLastWeek
        SameDayLastMonth
        SameDayLastQuarter
        SameDayLastYear
        ThisWeek
        LastWeek
        LastWeekToDate
        ThisMonth
        LastMonth
        LastMonthToDate
        SameMonthLastQuarter
        SameMonthLastYear
        ThisYear
        LastYear
        LastYearToDate
        ' Members other parts use (numbers follow the last one above unless a member names its like)
        [Last7Days]
        [Last3Months]
        [Week2Week]
        [MonthToToday]
        [LastFullMonth]
        [LastMonthToToday]
        [LastFullQuarter]
        [LastFullCalendarYear]
        [YearToToday]
        [YearToTodayWeekends]
        [LastFullYear]
    End Enum

#End Region


#Region "History/Performance Report"
    Public Enum StandardAnalyticsReportType
        Views
        Visits
        Colors
        Resolutions
    End Enum
#End Region

    Public Enum ModuleIndex
        HOURINDEX = 1
        MININDEX = 2
        AMINDEX = 3
        DAYINDEX = 4
    End Enum

    Public Enum SiteSetting As Long
        ActivityStreamEnabled = 1
        ActivityStreamEmailReplyEnabled = 2
        NotificationEmailReplyPrependMessage = 3
        DxHConnection = 4
        DxHInboundConnection = 5
        CampaignManagementSettings = 6
        DisableNotificationOfServicePackUpdate = 7
        ' Members other parts use (numbers follow the last one above unless a member names its like)
        [CampaignManagementSettingsKey] = 8
    End Enum

    Public Enum SuppressProviderBeacon
        None = 0
        ''' <summary>
        ''' Members = 1, Authors = 2 and All = 3 are implicit after None = 0. Numerically All equals
        ''' Members Or Authors, though the enum has no Flags attribute.
        ''' </summary>
        Members
        Authors
        All
    End Enum

#Region "Search Synonyms"

    Public Enum SynonymOrderBy
        name
        id
        keywords
    End Enum

    Public Enum SuggestedResultOrderBy
        keyword_id = 0
        name = 1
        content_id = 2
        title = 3
    End Enum
#End Region

#Region "Enumerations used by the other parts"
    ''' <summary>
    ''' The content_type column values that the asset and search queries combine.
    ''' </summary>
    Public Enum EkContentType
        Content = 1
        Forms = 2
        Archive_Content = 3
        ArchiveForms = 4
    End Enum
    ''' <summary>Whether an API object acts for the signed-in user or as an administrator.</summary>
    Public Enum ApiAccessMode
        LoggedInUser = 0
        Admin = 1
    End Enum
    Public Enum AplState
        Assigned = 1
    End Enum
    Public Enum AssetType
        [Default] = 0
    End Enum
    ''' <summary>Whether a task is assigned to a user or to a user group.</summary>
    Public Enum AssignToType
        AssignToUser = 0
        AssignToGroup = 1
    End Enum
    ''' <summary>A Boolean as the database's 0 and 1.</summary>
    Public Enum CMSBoolean
        [False] = 0
        [True] = 1
    End Enum
    ''' <summary>Blog post properties; the numbers are BlogPostDataType's.</summary>
    Public Enum CMSContentProperty
        Tags = 11
        Categories = 12
        Trackback = 13
        Pingback = 14
    End Enum
    ''' <summary>Where a link opens.</summary>
    Public Enum CMSOpenInTypes
        NEW_BROWSER = 0
        NEW_WINDOW = 1
        PARENT = 2
        TOP = 3
    End Enum
    Public Enum CMSProductType
        Content = 0
    End Enum
    ''' <summary>Whose a category is: a user's own or a community's.</summary>
    Public Enum CategoryType
        Personal = 0
        Community = 1
    End Enum
    ''' <summary>Activity type ids; the numbers are ActivityType's.</summary>
    Public Enum CmsActivityType
        CreateContentMessage = 13
        CreateMessage = 15
        CreateGroupMessage = 17
        CreateMicroMessage = 19
        CreateGroup = 22
        JoinGroup = 23
        UserAddedFriend = 24
        CreateCalendarEvent = 25
        UpdateCalendarEvent = 26
        CreateGroupCalendarEvent = 27
        UpdateGroupCalendarEvent = 28
        CreateGroupBoardContentMessage = 29
    End Enum
    ''' <summary>Group kinds; the numbers are GroupType's.</summary>
    Public Enum CmsGroupType
        CMSOnly = 0
        MemberOnly = 1
    End Enum
    Public Enum CmsUserFields
        AdDisplayName = 0
    End Enum
    ''' <summary>Built-in group ids; the numbers are UserGroups'.</summary>
    Public Enum CmsUserGroupIds
        Administrators = 1
        [Public] = 2
    End Enum
    ''' <summary>Built-in user ids: 0 the anonymous visitor, 1 the administrator (EkConstants.AdminUser).</summary>
    Public Enum CmsUserIds
        Anonymous = 0
        Administrator = 1
    End Enum
    ''' <summary>A CMS (author) user or a community (membership) user.</summary>
    Public Enum CmsUserType
        [Default] = 0
        Community = 1
    End Enum
    Public Enum CommunityGroupActions
        Join = 0
        EditGroup = 1
    End Enum
    ''' <summary>The number is GroupType.CommunityGroup's.</summary>
    Public Enum CommunityGroupType
        Community = 2
    End Enum
    Public Enum ContentMemberType
        User = 0
    End Enum
    Public Enum ESyncProfileType
        Standard = 0
    End Enum
    Public Enum EntityType
        Task = 0
    End Enum
    Public Enum FolderOrderByDirection
        Ascending = 0
        Descending = 1
    End Enum
    Public Enum LibType
        Images = 1
    End Enum
    Public Enum MetadataApplicableType
        Content = 0
    End Enum
    Public Enum ObjectTypes
        EcmCollection = 0
    End Enum
    Public Enum PagingTypes
        segment = 0
    End Enum
    Public Enum Permission
        NoPermission = 0
    End Enum
    ''' <summary>Whether a permission entry is a user's or a group's.</summary>
    Public Enum PermissionLevel
        User = 0
        Group = 1
    End Enum
    Public Enum PermissionedAction
        AddColleague = 0
        EditColleague = 1
    End Enum
    Public Enum PermissionedType
        User = 0
    End Enum
    ''' <summary>0 is "no recurrence", as in Jallavik.Cms.Common.RecurrenceType.</summary>
    Public Enum RecurrenceType
        NonRecurring = 0
    End Enum
    ''' <summary>What a task or content list returns.</summary>
    Public Enum ReturnType
        Tasks = 0
        ContentTasks = 1
        GroupTasks = 2
        GroupTasksWithState = 3
        GroupTasksAssignedToMe = 4
        GroupTasksAssignedToMeWithState = 5
        AssignedToUserForPreApproval = 6
        BlogPosts = 7
    End Enum
    ''' <summary>The kind of site a taxonomy path belongs to.</summary>
    Public Enum SiteType
        CommunityUser = 1
        CommunityGroup = 2
    End Enum
    Public Enum TaskHistoryType
        AssignUserGroup = 0
        TaskCreated = 1
        ReassignedToUser = 2
        AssignedToAllAuthors = 3
        ChangedTaskState = 4
        ChangedTaskType = 5
        PriorityChanged = 6
        DueDateChanged = 7
        StartDateChanged = 8
        TaskNameChanged = 9
        LanguageChanged = 10
        ContentLanguageChanged = 11
        ContentAssignedToContent = 12
        ContentUnassigned = 13
        DeleteUser = 14
    End Enum
    ''' <summary>Whether a task's assignee is a user or a user group.</summary>
    Public Enum TaskUserType
        IsUser = 0
        IsGroup = 1
    End Enum
    ''' <summary>Special values of a user limit: -1 read it from the licence key, -2 no limit.</summary>
    Public Enum UserFeatureSettingTypes
        GetUserSettingFromLicenseKey = -1
        Unlimited = -2
    End Enum
    Public Enum WebMenuDisplay
        WithText = 0
    End Enum
    Public Enum assetPublishStatus
        Overwrites = 0
    End Enum
#End Region

End Class
End Namespace
